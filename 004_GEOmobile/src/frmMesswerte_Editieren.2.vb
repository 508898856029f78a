' Handles loading, closing and keyboard control of a form for editing measured values. On load it
' turns on KeyPreview, scales the form and its image list to the device, stores the current LST,
' HST and optional LST defaults and the point-code averaging setting, clears the list, calls
' Meßstapel_ermitteln and then sets the focus. KeyDown moves the focus through a fixed ring: stack
' combo box, the re-evaluate button, output checkbox and averaging checkbox inside DetailView1,
' the list, then the OK button. KeyPress adds letter shortcuts, and Closing writes the averaging
' checkbox back to the global parameters and stops the stopwatch.
Imports System.ComponentModel
Imports NorbeTia.Backoffice
Imports NorbeTia.Basis
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter
Imports NorbeTia.Transformationen
Imports NorbeTia.Ausgleichung
Imports NorbeTia.Auswertung
Imports NorbeTia.mathematische_Funktionen

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Beim Schliessen der Form Eingaben in Temp-Variablen abspeichern
    ''' </summary>
    Private Sub frmMesswerte_Editieren_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'Standatwerte abspeichern
        Globale_Objekte.Parameter.Vorwahl_Auswertung_MittelungPunktcodes = If(chkMittelung_Punktcodes.Checked, "1", "0")

        'Zeitmessung beenden
        _Stopwatch_Zeit_seit_letztem_ButtonKlick.Stop()
    End Sub

    'Übersteuere das Eingabeverhalten der Tastatur
    Private Sub frmMesswerte_Editieren_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Real Tab keys skip this block, so a translated Tab is not translated again when it comes
        ' back through this handler.
        If e.KeyCode <> Keys.Tab Then
            ' A device key that maps to the tab key is sent again as a real Tab, or Shift+Tab
            ' while Shift is held, and handling stops here. The sent key then reaches the
            ' navigation code below as Keys.Tab.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
                e.Handled = True
                Funktionen.SendKeys(If(e.Shift = True, "+", "") & "{TAB}")
                Exit Sub
            End If
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 confirms like the OK button, but only while OK is visible and enabled.
            If cmdOK.Visible = True AndAlso cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs())
            Exit Sub
        ElseIf e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
            If cmbMessstapel.Focused = True Then
                ' The button is selected inside DetailView1 before the view gets the focus, so
                ' that focus lands on that item.
                DetailView1.SelectedItem = cmdNeuAuswerten_DV
                DetailView1.Focus()
                cmdNeuAuswerten_DV.SetFocus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is cmdNeuAuswerten_DV Then
                chkAusgabe.SetFocus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is chkAusgabe Then
                chkMittelung_Punktcodes.SetFocus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is chkMittelung_Punktcodes Then
                advancedList1.Focus()
                e.Handled = True
            ElseIf cmdOK.Focused = True Then
                cmbMessstapel.Focus()
                e.Handled = True
            ElseIf advancedList1.Focused AndAlso Not advancedList1.SelectedRow Is Nothing AndAlso advancedList1.SelectedRow.Index = advancedList1.DataRows.Count - 1 Then
                cmdOK.Focus()
            End If
        End If

        ' The backward ring is the reverse of the forward one. From the list's first row the focus
        ' goes back to the averaging checkbox, and from the combo box it wraps to OK.
        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = True) Then
            If cmbMessstapel.Focused = True Then
                cmdOK.Focus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is cmdNeuAuswerten_DV Then
                cmbMessstapel.Focus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is chkAusgabe Then
                DetailView1.SelectedItem = cmdNeuAuswerten_DV
                DetailView1.Focus()
                cmdNeuAuswerten_DV.SetFocus()
                e.Handled = True
            ElseIf DetailView1.Focused AndAlso DetailView1.SelectedItem Is chkMittelung_Punktcodes Then
                chkAusgabe.SetFocus()
                e.Handled = True
            ElseIf cmdOK.Focused = True Then
                advancedList1.Focus()
                e.Handled = True
            ElseIf advancedList1.Focused AndAlso Not advancedList1.SelectedRow Is Nothing AndAlso advancedList1.SelectedRow.Index = 0 Then
                chkMittelung_Punktcodes.SetFocus()
                e.Handled = True
            End If
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            'Aufruf Telemetrie Menü (einmal)
            e.Handled = True
            ' F6 opens the tachymeter telemetry menu once.
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
            Exit Sub
        End If

        If e.KeyCode = Keys.End Then
            ' When an input field in the DetailView is selected, End is left to that field.
            If DetailView_Eingabefeld_selektiert(DetailView1) = True Then Exit Sub
            Dim PageIndex As Integer = DetailView1.CurrentPageIndex
            ' OK gets the focus only on the first DetailView page, but End is marked handled on
            ' every page.
            If PageIndex = 0 Then cmdOK.Focus()
            e.Handled = True
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            'Hilfe-RTF anzeigen
            e.Handled = True
            ' F1 shows the help text for this form.
            RTF_anzeigen("Messwerte_editieren.rtf", Me, Nothing)
            Exit Sub
        End If

    End Sub

#Region "Initialisierung der Form"
    '-----------------------------------------------------------------------------
    ' Initialisierung der Form 
    '-----------------------------------------------------------------------------
    Private Sub frmMesswerte_Editieren_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Keyboard-Ereignisse immer an Form abfangen
        Me.KeyPreview = True

        'Standard-Darstellung Form (links, oben, rechts, unten) entsprechend Geräteauflösung skalieren
        Skalieren(Me, 0, 0)

        'Hardware Control Namen initialisieren (Namen, damit Programm auf verschiedenen Geräten läuft. Jedes Gerät hat andere Namen)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' Images are replaced only above factor 1. ImageList2 is treated as already stored at
        ' factor 2, so factor 3 scales it by 3/2 = 1.5. A factor between 1 and 2 uses the list
        ' unscaled.
        If Skalierungsfaktor_X > 1 Then

            'Basis-Skalierungsfaktor = 2
            If Skalierungsfaktor_X > 2 Then
                'ImageList2 doppelt skaliert, da IamgeList Basis-Darstellung definiert und 2-fach skaliert vorliegt!
                ImageList2 = Skaliere_ImageList(ImageList2, Skalierungsfaktor_X / 2, Skalierungsfaktor_Y / 2)
            End If
            Nummer_mit_Checkbox.ImageList = ImageList2
            Nummer_mit_Checkbox2.ImageList = ImageList2
            Nummer_mit_Checkbox3.ImageList = ImageList2
            Nummer_mit_Checkbox4.ImageList = ImageList2
        End If

        'Zahl der pro PageUp, PageDwon zu verschiebenden Zeilen ermitteln
        _PageUpDown_Scroll = CInt(Global.NorbeTia.Basis.Funktionen.Runden(advancedList1.Height / CDbl(advancedList1.Templates(0).Height), 0))

        'Vorwahl-Werte merken
        _Default_LST = Globale_Objekte.Parameter.LST
        _Default_HST = Globale_Objekte.Parameter.HST
        _Default_optionale_LSTs = Globale_Objekte.Parameter.optionale_LSTs_als_Liste
        ' Set from the interpreted parameter. Closing stores it back as "1" or "0".
        chkMittelung_Punktcodes.Checked = Globale_Objekte.Parameter.Vorwahl_Auswertung_MittelungPunktcodes_interpretiert

        'Merker für zuletzt angeklickte Messwerte-DataRow löschen
        _zuletzt_selektierte_DataRow = 0

        'Browser-Eintragungen löschen
        advancedList1.DataRows.Clear()

        'Ermittle alle Meßstapel
        Meßstapel_ermitteln()

        'Eingabe-Focus bei DataRows setzen, wen Datätze vorhanden, ansonsten auf cmdOK
        If Not advancedList1.DataRows Is Nothing AndAlso advancedList1.DataRows.Count > 0 Then
            ' The list gets the first focus only when it has rows; otherwise OK does.
            advancedList1.Focus()
        Else
            cmdOK.Focus()
        End If

        'Direkt zu Button Neuauswertung springen
        If Springe_zu_Neuauswertung = True Then
            ' Same focus steps as in KeyDown, used when the caller asks to jump straight to
            ' re-evaluation.
            DetailView1.SelectedItem = cmdNeuAuswerten_DV
            DetailView1.Focus()
            cmdNeuAuswerten_DV.SetFocus()
        End If

        'Zeitmessung seit letztem Button-Klick anhalten
        _Stopwatch_Zeit_seit_letztem_ButtonKlick.Stop()

    End Sub

    'Tastenkürzel der Form auswerten
    Private Sub frmMesswerte_Editieren_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        'Escape mit Enter vereinheitlichen
        If e.KeyChar = Chr(System.Windows.Forms.Keys.Escape) Then
            ' Escape behaves the same as the OK button.
            cmdOK_Click(cmdOK, New System.EventArgs)
        End If

        ' N or n starts re-evaluation, but only while that button is enabled.
        If Char.ToLower(e.KeyChar) = Char.ToLower("N"c) AndAlso cmdNeuAuswerten_DV.Enabled Then
            cmdNeuAuswerten_DV_Clicked(cmdNeuAuswerten_DV, New Resco.Controls.DetailView.ItemEventArgs)
        End If

        If Char.ToLower(e.KeyChar) = Char.ToLower("E"c) Then
            ' E or e toggles the output checkbox.
            chkAusgabe.Checked = Not chkAusgabe.Checked
        End If

        If Char.ToLower(e.KeyChar) = Char.ToLower("M"c) Then
            ' M or m toggles point-code averaging, which Closing saves as the new default.
            chkMittelung_Punktcodes.Checked = Not chkMittelung_Punktcodes.Checked
        End If

    End Sub
#End Region

End Class
