''' <summary>
''' A form that lists calculation error-log entries in a grid and opens the matching calculation
''' dialog for the selected entry. init must be called before the form is shown: it stores the log
''' and the default values, then fills one grid row per log entry in list order. That order lets
''' cmdLogBearbeiten_Click use the grid's active row index directly as an index into _Fehler_Log.
''' Berechnung_Bearbeiten then picks an editor form by calculation type, passing either PNR or the
''' stored defaults. Key handlers map hardware keys to Tab, F6, F10, Escape, Enter and End actions.
''' </summary>
Public Class frmMesswerte_Editieren_Fehlerlog

    Private _Default_LST As String = ""
    Private _Default_HST As String = ""
    Private _Default_optionale_LSTs As List(Of String)
    Private _Fehler_Log As List(Of Messwerte_Log_Eintrag)

    Public Sub New()

        InitializeComponent()

        ' In portrait mode the grid gets 80 pixels taller, so both buttons move down by the same
        ' 80 to stay below it.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            SmartGrid1.Width = 240
            SmartGrid1.Height += 80
            SmartGrid1.ScrollBars = ScrollBars.Both
            cmdLogSchließen.Left -= 80
            cmdLogSchließen.Top += 80
            cmdLogBearbeiten.Top += 80
        End If

    End Sub

    Private Sub frmMesswerte_Editieren_Fehlerlog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The literal Tab key is excluded so the Tab produced by SendKeys is not caught and
        ' re-sent; only other keys that Bereinige_Keycode maps to Tab are swallowed and replaced,
        ' with a "+" prefix for Shift+Tab.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift = True, "+", "") & "{TAB}")
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 closes the form only while the close button is visible and enabled, just as a
            ' mouse click would require.
            If cmdLogSchließen.Visible = True AndAlso cmdLogSchließen.Enabled = True Then cmdLogSchließen_Click(cmdLogSchließen, New System.EventArgs())
        Else
            ' End is always marked handled, but it moves focus to the close button only while
            ' DetailView1 shows its first page.
            If e.KeyCode = Keys.End Then
                Dim tabindexSeiten As Integer
                tabindexSeiten = DetailView1.CurrentPageIndex
                If tabindexSeiten = 0 Then
                    cmdLogSchließen.Focus()
                End If
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub frmMesswerte_Editieren_Fehlerlog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' KeyPreview lets the form's KeyDown and KeyPress handlers see keys before the focused
        ' control does.
        Me.KeyPreview = True

        Skalieren(Me, 0, 0)

        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        SmartGrid1.AutoResizeColumns()

    End Sub

    Private Sub frmMesswerte_Editieren_Fehlerlog_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress

        ' Escape (character 27) closes the form; Enter opens the editor only when the grid has
        ' focus, so Enter on a button keeps its normal behaviour.
        If e.KeyChar = Chr(27) Then
            cmdLogSchließen_Click(cmdLogSchließen, New System.EventArgs)
        ElseIf e.KeyChar = Chr(Keys.Return) Then
            If SmartGrid1.Focused = True Then
                cmdLogBearbeiten_Click(cmdLogBearbeiten, New System.EventArgs)
            End If
        End If

    End Sub

    Sub init(ByVal Fehler_Log As List(Of Messwerte_Log_Eintrag), _
            ByVal Default_LST As String, _
            ByVal Default_HST As String, _
            ByVal optionale_LSTs As List(Of String))

        ' The list is stored by reference; cmdLogBearbeiten_Click later indexes it by grid row, so
        ' it must keep the same entries in the same order as the rows built below.
        _Fehler_Log = Fehler_Log
        _Default_LST = Default_LST
        _Default_HST = Default_HST
        _Default_optionale_LSTs = optionale_LSTs

        ' BeginInit and SuspendLayout are paired with EndInit and ResumeLayout in both branches
        ' below, so the grid is released whether or not there are entries.
        Me.SmartGrid1.BeginInit()
        Me.SmartGrid1.SuspendLayout()

        SmartGrid1.Rows.Clear()

        If Fehler_Log.Count > 0 Then


            For i = 0 To Fehler_Log.Count - 1

                Dim mylist As New List(Of String)
                mylist.Add(Fehler_Log(i).PNR)
                mylist.Add(Fehler_Log(i).FehlerInfo)
                ' The third column joins the index with the type's text, e.g. index 3 and a
                ' Bogenschnitt type give "3 - " followed by the text Berechnungstyp_zu_String
                ' returns.
                mylist.Add(CStr(Fehler_Log(i).Berechnung_Index_in_Meßstapel) & " - " & Funktionen.Berechnungstyp_zu_String(Fehler_Log(i).zugehörige_Berechnung.Typ))
                ' Only the last two characters of Meßstapel are used, converted to an integer and
                ' back, so "...07" shows as "7"; Meßstapel must be at least two characters long
                ' and end in digits, or Substring or ToInt32 throws.
                mylist.Add(CStr(Convert.ToInt32(Fehler_Log(i).Meßstapel.Substring(Fehler_Log(i).Meßstapel.Length - 2))))
                Dim myROW As New Resco.Controls.SmartGrid.Row(mylist)
                Me.SmartGrid1.Rows.Add(myROW)

            Next

            Me.SmartGrid1.EndInit()
            Me.SmartGrid1.ResumeLayout()

            ' With at least one row, the grid gets focus and row 0 becomes active, so Enter or the
            ' edit button works at once.
            Me.SmartGrid1.Focus()
            Me.SmartGrid1.ActiveRowIndex = 0

        Else
            Me.SmartGrid1.EndInit()
            Me.SmartGrid1.ResumeLayout()
        End If
    End Sub

    Private Sub cmdLogSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogSchließen.Click

        Me.Close()

    End Sub

    Private Sub cmdLogBearbeiten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogBearbeiten.Click

        If SmartGrid1.ActiveRowIndex >= 0 Then
            ' The active row index is used directly as the index into _Fehler_Log, which holds
            ' because init added the rows in list order.
            Berechnung_Bearbeiten(_Fehler_Log(SmartGrid1.ActiveRowIndex).zugehörige_Berechnung, _Fehler_Log(SmartGrid1.ActiveRowIndex).PNR)
        End If

    End Sub

    Private Sub SmartGrid1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmartGrid1.DoubleClick

        cmdLogBearbeiten_Click(cmdLogBearbeiten, New System.EventArgs)

    End Sub

    Private Sub Berechnung_Bearbeiten(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal PNR As String)

        Select Case Berechnung_zum_Bearbeiten.Typ
            Case Berechnung.Typdefinitionen.Bogenschnitt
                ' Each editor form is created only on first use and reused afterwards;
                ' Initialisiere_Berechnung is called every time so the reused form shows the
                ' current calculation.
                If myfrmBogenschnitt Is Nothing Then
                    myfrmBogenschnitt = New frmBogenschnitt
                End If
                myfrmBogenschnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, PNR)
                myfrmBogenschnitt.ShowDialog()

            Case Berechnung.Typdefinitionen.Flächenberechnung
                If myfrmFlächenberechnung Is Nothing Then
                    myfrmFlächenberechnung = New frmFlächenberechnung
                End If
                ' Flächenberechnung, Kreisbogenberechnung and Ziele_erfassen get the stored
                ' defaults from init instead of PNR; Flächenberechnung,
                ' Richtungswinkel_und_Entfernung and Ziele_erfassen also get False and the
                ' calculation's Info_Ausgeben.
                myfrmFlächenberechnung.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, False, _Default_LST, _Default_HST, Berechnung_zum_Bearbeiten.Info_Ausgeben)
                myfrmFlächenberechnung.ShowDialog()

            Case Berechnung.Typdefinitionen.Geraden_Parallelenschnitt
                If myfrmGeradenParallelenSchnitt Is Nothing Then
                    myfrmGeradenParallelenSchnitt = New frmGeraden_Parallelen_Schnitt
                End If
                myfrmGeradenParallelenSchnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, PNR)
                myfrmGeradenParallelenSchnitt.ShowDialog()

            Case Berechnung.Typdefinitionen.Kreis_Geradenschnitt
                If myfrmKreisParallelenschnitt Is Nothing Then
                    myfrmKreisParallelenschnitt = New frmKreis_Geraden_Schnitt
                End If
                myfrmKreisParallelenschnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, PNR)
                myfrmKreisParallelenschnitt.ShowDialog()

            Case Berechnung.Typdefinitionen.Kreisbogenberechnung
                If myfrmBogenberechnung Is Nothing Then
                    myfrmBogenberechnung = New frmBogenberechnung
                End If
                myfrmBogenberechnung.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, _Default_LST, _Default_HST, _Default_optionale_LSTs)
                myfrmBogenberechnung.ShowDialog()

            Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
                If myfrmOrthogonaleKleinpunkte Is Nothing Then
                    myfrmOrthogonaleKleinpunkte = New frmOrthogonale_Kleinpunkte
                End If
                myfrmOrthogonaleKleinpunkte.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, PNR)
                myfrmOrthogonaleKleinpunkte.ShowDialog()

            Case Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung
                If myfrmStreckenberechnung Is Nothing Then
                    myfrmStreckenberechnung = New frmStreckenberechnung
                End If
                myfrmStreckenberechnung.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, False, Berechnung_zum_Bearbeiten.Info_Ausgeben)
                myfrmStreckenberechnung.ShowDialog()

            Case Berechnung.Typdefinitionen.Ziele_erfassen
                If myfrmPolarPunktBerechnung Is Nothing Then
                    myfrmPolarPunktBerechnung = New frmPolarpunktberechnung
                End If
                myfrmPolarPunktBerechnung.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, False, _Default_LST, _Default_HST, _Default_optionale_LSTs, Berechnung_zum_Bearbeiten.Info_Ausgeben)
                myfrmPolarPunktBerechnung.ShowDialog()

            ' A Transformation entry opens no dialog and shows no message.
            Case Berechnung.Typdefinitionen.Transformation

            Case Else
                ' Any other type shows an error naming the numeric type value, and no dialog is
                ' opened.
                Messagebox_mit_Standardbuttons_anzeigen("Der Berechnungsdialog konnte nicht initialisiert werden!" & Environment.NewLine & _
                                                       Environment.NewLine & _
                                                       "Unbekannter Berechnungstyp: " & CStr(Berechnung_zum_Bearbeiten.Typ), _
                                                       MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End Select

    End Sub

End Class
