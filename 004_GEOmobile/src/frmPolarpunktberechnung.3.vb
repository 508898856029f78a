' Partial form class for polar point measurement that holds the form's mode and measurement state
' in properties whose setters also update the controls. Setting Messung_läuft to False stops a
' running measurement in a fixed order: first any prism search is cancelled, then the driver's
' measurement is cancelled or the tracking flag is set, then the worker thread is joined or
' aborted, and only then are pages, buttons, timer and the prism search control reset.
' Position_aktuell and Polarpunkte_zurücksetzen keep the position button text in line with the
' _Polarpunkte list. Messmodus and Aktuellen_Messmodus_darstellen highlight the button of the
' active measurement mode.
Imports Resco.Controls.OutlookControls.ImageButton

Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter.Parameter

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Underlines the ItemPageBreak3 caption while the mode is on and keeps it regular otherwise,
    ''' taking the size from ItemPageBreak4. OK and Abbrechen are switched opposite to each other,
    ''' so exactly one of them is enabled after each set.
    ''' </summary>
    Private Property Achsabsteckung_Modus() As Boolean
        Set(ByVal value As Boolean)
            _Achsabsteckung_Modus = value

            Dim alteSchrift As Font = ItemPageBreak3.TextFont
            If _Achsabsteckung_Modus Then
                ItemPageBreak3.TextFont = New Font(ItemPageBreak3.TextFont.Name, ItemPageBreak4.TextFont.Size, FontStyle.Underline)
            Else
                ItemPageBreak3.TextFont = New Font(ItemPageBreak3.TextFont.Name, ItemPageBreak4.TextFont.Size, FontStyle.Regular)
            End If
            ' The old font is disposed only after it has been replaced, and only if it is a
            ' different object from the one now assigned, so the font in use is never disposed.
            If Not alteSchrift Is Nothing AndAlso Not alteSchrift Is ItemPageBreak3.TextFont Then alteSchrift.Dispose()

            cmdSG_OK.Enabled = Not _Achsabsteckung_Modus
            cmdSG_Abbrechen.Enabled = _Achsabsteckung_Modus
        End Set
        Get
            Return _Achsabsteckung_Modus
        End Get
    End Property

    ''' <summary>
    ''' Plain flag with no side effects, unlike the other setters here.
    ''' </summary>
    Public Property Neuauswertung_wurde_abgebrochen() As Boolean
        Set(ByVal value As Boolean)
            _Neuauswertung_wurde_abgebrochen = value
        End Set
        Get
            Return _Neuauswertung_wurde_abgebrochen
        End Get
    End Property

    Private Property Position_aktuell() As Integer
        Set(ByVal value As Integer)
            _Position_aktuell = value

            ' The text uses a one-based position and the current list count. For example, value 0
            ' with three points gives Neupunktposition_Buttontext(1, 3), so the list must be
            ' updated before this property is set.
            cmdNeupunktePosition.Text = Funktionen.Neupunktposition_Buttontext(value + 1, _Polarpunkte.Count)
        End Set
        Get
            Return _Position_aktuell
        End Get
    End Property

    ''' <summary>
    ''' After a reset the list always holds exactly one point with the default values and 0.0.
    ''' Position is set after the Add, so the button text is built with a count of 1.
    ''' </summary>
    Public Sub Polarpunkte_zurücksetzen()
        _Polarpunkte.Clear()
        _Polarpunkte.TrimExcess()
        _Polarpunkte.Add(New Polarpunkt(_Default_LST, _Default_HST, 0.0))
        Position_aktuell = 0
    End Sub

    ''' <summary>
    ''' The field is stored first, so the checks of _Messung_läuft further down already see the new
    ''' value. Starting a measurement only updates the controls, while stopping also winds down the
    ''' driver and the worker thread before the controls are updated.
    ''' </summary>
    Private Property Messung_läuft() As Boolean
        Set(ByVal value As Boolean)
            _Messung_läuft = value

            If Not value Then
                ' Messung wird abgebrochen -> das kann erst nach Abbruch eines laufenden Prismensuchprozesses erfolgen!
                If Not Tachymetertreiber Is Nothing Then
                    If Tachymetertreiber.Prismensuche_läuft Then
                        Tachymetertreiber.Prismensuche_abbrechen()
                    End If
                    Dim Stopuhrprismensuchabbruch As New Stopwatch
                    Stopuhrprismensuchabbruch.Start()
                    ' Polls every 50 ms and pumps messages, giving up after about 5000 ms so a
                    ' driver that never reports the end cannot hang the form.
                    While Tachymetertreiber.Prismensuche_läuft
                        Application.DoEvents()
                        Threading.Thread.Sleep(50) '  Verhindert die Fehlerhafte Funktion des Abbruchs   
                        If Stopuhrprismensuchabbruch.ElapsedMilliseconds > 5000 Then Exit While ''muss eingefügt werden da sofort While-Schleife abgebrochen wird 
                        ' Andernfalls wird die Schleife so oft durchlaufen wie die CPU-Takte es zulassen
                        ' (v.a. bei schnellen Smartphones/PDAs ein Problem!)
                    End While
                    Stopuhrprismensuchabbruch.Stop()
                    ' Set whenever a driver exists and the measurement stops, whether or not a
                    ' prism search was running.
                    _Trackingmodus_abbrechen = True
                End If
            End If


            ' Everything up to the page handling below runs only when a measurement thread object
            ' has been created.
            If Not _Thread_Messwerte_ermitteln Is Nothing Then

                '_Thread_Messwerte_ermitteln.Abort() -> Schnittstellenfehler! -> siehe:
                ' http://www.vbarchiv.net/faq/faq_vbnet_multithreading.html :
                'Ein Thread kann nicht innerhalb einer DLL "besucht" werden, wenn die schnittstellenspezifische
                'Thread-Verwaltung des IDE (in der Entwicklungsumgebung von MS) beim Programmstart nicht aktiviert wurde
                'oder der Thread aktuell Aufrufe an die Tachymeter-DLL tätigt.
                'In diesem Fall wird eine "ComException" (Schnittstellenfehler) ausgelöst.
                ' > Aus diesem Grund und im Falle eines zuvor gestarteten Trackings ist es wichtig, auf die Beendigung des
                ' laufenden Prozesses zu warten:

                If Not _Messung_läuft Then
                    If Not Tachymetertreiber Is Nothing Then
                        ' While tracking is active, the thread is only told to stop through the
                        ' flag; Messung_abbrechen is called only outside tracking.
                        If Tachymetertreiber.Trackingmodus_aktiv Then
                            _Trackingmodus_abbrechen = True
                        Else
                            Try
                                Tachymetertreiber.Messung_abbrechen()  ' -> v.a. in der Trackinganwendung wichtig!
                            Catch ex As Exception

                                ' Keine Funktionsanweisungen hier!
                                ' (der Befehl "Messung_abbrechen()" führt bei jeder Anwendung zu einem Fehler,
                                ' da der Messvorgang bereits aktiv abgebrochen worden ist!

                            End Try
                        End If

                    End If
                End If

                Try
                    If Not _Messung_läuft Then
                        Dim Messthread As Threading.Thread = _Thread_Messwerte_ermitteln
                        Dim Stopuhrthreadende As New Stopwatch
                        Stopuhrthreadende.Start()
                        ' Join(50) waits in 50 ms slices while DoEvents keeps the UI responsive.
                        ' If the thread is still running after about 5000 ms (roughly 100 passes),
                        ' the loop exits and the check below aborts it.
                        While Not Messthread.Join(50)
                            Application.DoEvents()
                            If Stopuhrthreadende.ElapsedMilliseconds > 5000 Then Exit While
                        End While
                        Stopuhrthreadende.Stop()
                        ' Join(0) tests whether the thread has ended without waiting.
                        If Not Messthread.Join(0) Then
                            Messthread.Abort()
                        End If
                    End If

                Catch ex As Exception
                    ' A failure is shown to the user, and the remaining UI updates in this setter
                    ' still run.
                    Funktionen.Fehlerdialog(ex, "Fehler beim Versuch, die Messung abzubrechen:")
                End Try
            End If

            ' While measuring, only the tab of the current page stays enabled. For example,
            ' CurrentPageIndex 1 leaves only Pages(1) selectable. After the measurement, pages 2
            ' and 3 are enabled only outside _Bearbeiten_Modus.
            If _Messung_läuft Then
                DetailView1.Pages(0).PagingItem.Enabled = DetailView1.CurrentPageIndex = 0
                DetailView1.Pages(1).PagingItem.Enabled = DetailView1.CurrentPageIndex = 1
                DetailView1.Pages(2).PagingItem.Enabled = DetailView1.CurrentPageIndex = 2
                DetailView1.Pages(3).PagingItem.Enabled = DetailView1.CurrentPageIndex = 3
            Else
                DetailView1.Pages(0).PagingItem.Enabled = True
                DetailView1.Pages(1).PagingItem.Enabled = True
                DetailView1.Pages(2).PagingItem.Enabled = Not _Bearbeiten_Modus
                DetailView1.Pages(3).PagingItem.Enabled = Not _Bearbeiten_Modus
            End If

            txtPNR_N.Enabled = Not value
            cmdPNR_N.Enabled = Not value
            ' The measurement buttons are also kept disabled in _Bearbeiten_Modus, even when no
            ' measurement is running.
            cmdMessung_E.Enabled = Not (value OrElse _Bearbeiten_Modus)
            cmdMessung_I.Enabled = Not (value OrElse _Bearbeiten_Modus)
            cmdMessung_R.Enabled = Not (value OrElse _Bearbeiten_Modus)
            cmdMessung_W.Enabled = Not (value OrElse _Bearbeiten_Modus)
            cmdMessung_GW.Enabled = Not (value OrElse _Bearbeiten_Modus)
            cmdNeupunktePosition.Enabled = Not value

            If Not value Then
                ' The timer is only switched off here; this setter never switches it on.
                tmr_Messung.Enabled = False
            End If

            HeaderMessung.Visible = value
            HeaderMessungAbsteckmodus.Visible = value

            Try
                ' The prism search control is stopped, disposed and cleared only when a
                ' measurement stops. Errors are written to the log file instead of being shown.
                If Not value AndAlso Not _Messung_ctrlPrismaSuchen Is Nothing Then
                    _Messung_ctrlPrismaSuchen.Stoppen()
                    _Messung_ctrlPrismaSuchen.Dispose()
                    _Messung_ctrlPrismaSuchen = Nothing
                End If
            Catch ex As Exception
                Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Schließen des 'Prisma suchen'-Fensters.", False)
            End Try

            If Not value Then Funktionen.Cursor_Default()

            '---> für das Darstellen von Symbolen auf der Oberfläche:
            DetailView1.Refresh()
        End Set
        Get
            Return _Messung_läuft
        End Get
    End Property

    ''' <summary>
    ''' Each set immediately redraws the mode highlight.
    ''' </summary>
    Public Property Messmodus() As Global.NorbeTia.Tachymeter.Parameter.Messmodus
        Set(ByVal value As Global.NorbeTia.Tachymeter.Parameter.Messmodus)
            _Messmodus = value
            Aktuellen_Messmodus_darstellen()
        End Set
        Get
            Return _Messmodus
        End Get
    End Property

    ''' <summary>
    ''' The button for the active mode gets the focused end colour and the other three get the
    ''' normal one; a mode outside these four leaves all four normal. With the AppearanceBorder
    ''' style the gradient end colour is changed, otherwise the BackColor.
    ''' </summary>
    Private Sub Aktuellen_Messmodus_darstellen()

        If cmdMessung_E.ButtonStyle = ButtonType.AppearanceBorder Then
            cmdMessung_E.GradientColors.EndColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Distanzmessung, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_I.GradientColors.EndColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Prismensuche, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_R.GradientColors.EndColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Richtungsmessung, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_W.GradientColors.EndColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung_Satz, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
        Else
            cmdMessung_E.BackColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Distanzmessung, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_I.BackColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Prismensuche, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_R.BackColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Richtungsmessung, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
            cmdMessung_W.BackColor = If(Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung_Satz, Button_GradientStandard_Focused.EndColor, Button_GradientStandard_Normal.EndColor)
        End If
        ' The buttons are refreshed explicitly so the new colours appear at once; the two
        ' Absteckung buttons are only refreshed, not recoloured.
        cmdMessung_E.Refresh()
        cmdMessung_I.Refresh()
        cmdMessung_R.Refresh()
        cmdMessung_W.Refresh()
        cmdAbsteckung_R.Refresh()
        cmdAbsteckung_I.Refresh()
    End Sub

End Class
