' Part of the circular arc form: it handles keyboard navigation through the detail view, the
' pick-lists for point attributes, resolving the three point numbers, and the arc calculation.
' When a point number field loses focus, the number is looked up or a new point is entered by
' dialog. The result goes into the shared _Punkt, _Punkt_Lagen and _Punkt_Höhen slots, and
' Berechnen then runs. Berechnen reads those slots, computes radii and arc length, and writes the
' intermediate point count and arc length back to the fields. The flags _txtPNR_LostFocus_läuft,
' _Berechnung_läuft and _Verarbeite_Tastendruck block re-entry while dialogs or focus changes
' raise further events. Leeren resets fields and slots, by page or fully.
#Region "Imports"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis.Parameter
Imports NorbeTia.Platforminfo.Settings
Imports MideVo_Controls
#End Region

Partial Public Class frmBogenberechnung
  Inherits MideVo_Controls.Form


#Region "Tastatureingaben"

  ''' <summary>
  ''' Moves forward on Enter. A point number field holding "0" keeps the focus, and so does an empty
  ''' one. After the move, any point field that was just left with "0" or empty is reselected.
  ''' </summary>
  Private Sub Nächstes_Control()

    Aktualisiere_Detailview_Werte(True)
    ' txtPNR_1 is also tested when it was the last field left, so a "0" there still blocks the
    ' move even after the selection has shifted.
    If DetailView1.SelectedItem Is txtPNR_1 OrElse _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
      If txtPNR_1.Text.Trim = "0" Then
        ' Jumping to Label_Weiter also skips clearing _Zuletzt_Selektiertes_Control, so the same
        ' field stays tracked for the next Enter.
        GoTo Label_Weiter
      ElseIf txtPNR_1.Text.Trim = "" Then
        Exit Sub
      End If
    End If

    If DetailView1.SelectedItem Is txtPNR_2 Then
      If txtPNR_2.Text.Trim = "0" Then
        GoTo Label_Weiter
      ElseIf txtPNR_2.Text.Trim = "" Then
        Exit Sub
      End If
    End If

    If DetailView1.SelectedItem Is txtPNR_3 Then
      If txtPNR_3.Text.Trim = "0" Then
        GoTo Label_Weiter
      ElseIf txtPNR_3.Text.Trim = "" Then
        Exit Sub
      End If
    End If


    If DetailView1.SelectedItem Is txtPNR_N Then
      If txtPNR_N.Text.Trim = "0" Then
        GoTo Label_Weiter
      ElseIf txtPNR_N.Text.Trim = "" Then
        Exit Sub
      End If
    End If


    ' Enter on txtKST goes straight to cmdOK instead of to the next detail view item.
    If DetailView1.SelectedItem Is txtKST Then
      cmdOK.Focus()
      Exit Sub
    End If

    Dim ok As Boolean
    ' The second argument sets the direction: False here, True in Vorheriges_Control.
    ok = Detailview_Focus_NächstesControl(DetailView1, False, True, False)


    ' The point field LostFocus handler stores its sender in _Zuletzt_Selektiertes_Control and may
    ' set the value to "0". If that happened during this move, the selection is put back on that
    ' field.
    If _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
      If txtPNR_1.Text.Trim = "0" OrElse txtPNR_1.Text.Trim = "" Then
        DetailView1.SelectedItem = txtPNR_1
        Exit Sub
      End If
    End If
    If _Zuletzt_Selektiertes_Control Is txtPNR_2 Then
      If txtPNR_2.Text.Trim = "0" OrElse txtPNR_2.Text.Trim = "" Then
        DetailView1.SelectedItem = txtPNR_2
        Exit Sub
      End If
    End If
    If _Zuletzt_Selektiertes_Control Is txtPNR_3 Then
      If txtPNR_3.Text.Trim = "0" OrElse txtPNR_3.Text.Trim = "" Then
        DetailView1.SelectedItem = txtPNR_3
        Exit Sub
      End If
    End If
    If _Zuletzt_Selektiertes_Control Is txtPNR_N Then
      If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
        DetailView1.SelectedItem = txtPNR_N
        Exit Sub
      End If
    End If

    ' Cleared only after a successful move, so an old field cannot pull the focus back on a later
    ' Enter.
    _Zuletzt_Selektiertes_Control = Nothing
Label_Weiter:
  End Sub

  ''' <summary>
  ''' Moves backward without the point number checks. It clears the last field so the next forward
  ''' move does not jump back.
  ''' </summary>
  Private Sub Vorheriges_Control()
    Dim ok As Boolean
    ok = Detailview_Focus_NächstesControl(DetailView1, True, True, False)
    _Zuletzt_Selektiertes_Control = Nothing
  End Sub

  ''' <summary>
  ''' Opens the point matrix so a new point number can be chosen graphically. A new matrix form is
  ''' created if the dispose call leaves the field Nothing.
  ''' </summary>
  Private Sub Neupunkt_aus_Grafik_wählen()
    Form_Dispose_x86(myfrmPunktmatrix)
    If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

    ' While this is True, the point field LostFocus handler returns at once outside edit mode.
    ' Focus changes caused by the modal dialog therefore start no lookup.
    _Verarbeite_Tastendruck = True
    myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
    Berechnungszoom_initialisieren()
    myfrmPunktmatrix.ShowDialog()
    _Verarbeite_Tastendruck = False

    Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt)
    gewählte_Punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
    ' A number is taken only if exactly one point was picked. Tag stores whether it is an old
    ' point, the same flag the point fields use to choose old or current data.
    If gewählte_Punkte.Count = 1 Then
      txtPNR_N.Value = gewählte_Punkte(0).Punkt.Punktnummer
      txtPNR_N.Tag = gewählte_Punkte(0).ist_Altpunkt
    End If
    DetailView1.SelectedItem = txtPNR_N
  End Sub


#End Region


#Region "Genauigkeitsstufe"

  ''' <summary>
  ''' Stores the selected item before opening the pick-list, so the close handler writes back to the
  ''' same control even if the selection moves meanwhile. Items without a matching list leave the
  ''' flag False and show nothing.
  ''' </summary>
  Private Sub Auswahlhilfe_anzeigen()
    _Auswahlhilfe_angezeigt = False
    _Auswahlhilfe_Item = DetailView1.SelectedItem

    _Auswahlhilfe_angezeigt = True
    If _Auswahlhilfe_Item Is txtABM Then
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, CStr(txtABM.Value), "Abmarkungsart")
    ElseIf _Auswahlhilfe_Item Is cmbOA Then
      ' The combobox index is converted to an object type value before it is passed, and the close
      ' handler converts the chosen name back to an index.
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
    ElseIf _Auswahlhilfe_Item Is txtSY Then
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, CStr(txtSY.Value), "Symbolcode")
    ElseIf _Auswahlhilfe_Item Is txtGST Then
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, CStr(txtGST.Value), "Genauigkeit")
    ElseIf _Auswahlhilfe_Item Is txtKST Then
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, CStr(txtKST.Value), "Koord.-Status")
    ElseIf _Auswahlhilfe_Item Is txtDES Then
      Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, CStr(txtDES.Value), "Herkunft")
    Else
      _Auswahlhilfe_angezeigt = False
    End If
    If _Auswahlhilfe_angezeigt Then
      Auswahlhilfe.Show()
      Auswahlhilfe.BringToFront()
    End If
  End Sub
  ''' <summary>
  ''' Writes the chosen key into the remembered control only on OK. Whatever the result, the
  ''' remembered item is reselected and focused again, and the flag is cleared.
  ''' </summary>
  Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
    If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then
      If _Auswahlhilfe_Item Is txtABM Then
        txtABM.Value = Auswahlhilfe.Gewählte_Kennung
      ElseIf _Auswahlhilfe_Item Is cmbOA Then
        cmbOA.SelectedIndex = Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
      ElseIf _Auswahlhilfe_Item Is txtSY Then
        txtSY.Value = Auswahlhilfe.Gewählte_Kennung
      ElseIf _Auswahlhilfe_Item Is txtGST Then
        txtGST.Value = Auswahlhilfe.Gewählte_Kennung
      ElseIf _Auswahlhilfe_Item Is txtKST Then
        txtKST.Value = Auswahlhilfe.Gewählte_Kennung
      ElseIf _Auswahlhilfe_Item Is txtDES Then
        txtDES.Value = Auswahlhilfe.Gewählte_Kennung
      End If
    End If
    DetailView1.SelectedItem = _Auswahlhilfe_Item
    If DetailView1.SelectedItem IsNot Nothing Then DetailView1.SelectedItem.SetFocus()
    DetailView1.Focus()
    _Auswahlhilfe_angezeigt = False
  End Sub

#End Region


#Region "frmLoad"

  ''' <summary>
  ''' KeyPreview lets the form see key presses before the focused control.
  ''' </summary>
  Private Sub frm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    KeyPreview = True
    Skalieren(Me, 0, 0)
    Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert


    ' The save icons are hidden in edit mode.
    ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
    ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus
    ItemPicture_Speichern11.Visible = Not _Bearbeiten_Modus
    ItemPicture_Speichern12.Visible = Not _Bearbeiten_Modus

    ' Outside edit mode the title gets one leading space per unit of the rounded X scale factor,
    ' plus seven more. For example, a factor of 1.5 rounds to 2, giving 9 spaces. Portrait screens
    ' trim this padding.
    HeaderTitel.Label = If(_Bearbeiten_Modus = False, String_anhand_Zeichen_und_Anzahl(" ", CInt(RoundAwayFromZero(Skalierungsfaktor_X, 0))) & "       Kreisbogenberechnung", "Kreisbogenberechnung")
    If ist_Hochformat_Bildschirm() Then HeaderTitel.Label = HeaderTitel.Label.Trim

    HeaderNeupunkte.Label = HeaderTitel.Label

    ' The default height and position status are captured before Leeren. New points created in
    ' txtPNR_LostFocus take these defaults.
    If _Bearbeiten_Modus = False Then
      _Default_HST = Parameter.HST
      _Default_LST = Parameter.LST
      Leeren()
    End If

    TABLET_numerische_Tastatur_anzeigen()

    Funktionen.Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung, 1)

    Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
  End Sub


#End Region


#Region "Eingabefelder"

  ''' <summary>
  ''' Clears the form in parts. The page 1 block runs for page 0 or 1, or when Reset is set. The
  ''' page 2 block runs for page 0 or 2, or when Reset is set. For example, Leeren(False, 1) clears
  ''' only the three point fields and their slots, while Leeren(True, 1) clears both pages.
  ''' Leeren(False, 0) clears both pages but keeps the calculation and the current page.
  ''' </summary>
  Private Sub Leeren(Optional Reset As Boolean = True, Optional Nur_Seite_n As Integer = 0)

    If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 OrElse Reset Then
      _Zuletzt_Selektiertes_Control = Nothing

      Header1Pkt_X.Label = "" : Header1Pkt_Y.Label = ""
      Header2Pkt_X.Label = "" : Header2Pkt_Y.Label = ""
      Header3Pkt_X.Label = "" : Header3Pkt_Y.Label = ""

      Header1Pkt_X.LabelBackColor = Color.Transparent : Header2Pkt_X.LabelBackColor = Color.Transparent : Header3Pkt_X.LabelBackColor = Color.Transparent
      Header1Pkt_Y.LabelBackColor = Color.Transparent : Header2Pkt_Y.LabelBackColor = Color.Transparent : Header3Pkt_Y.LabelBackColor = Color.Transparent

      lbR1.Text = ""
      lbR2.Text = ""
      lbBogenlänge.Text = ""

      txtPNR_1.Text = "" : txtPNR_2.Text = "" : txtPNR_3.Text = ""

      txtPNR_1.Tag = False : txtPNR_2.Tag = False : txtPNR_3.Tag = False

      ' Empties the shared slots that Berechnen reads, so it clears the results until three points
      ' are entered again.
      _Punkt(0) = Nothing : _Punkt(1) = Nothing : _Punkt(2) = Nothing
      _Punkt_Höhen(0) = Nothing : _Punkt_Höhen(1) = Nothing : _Punkt_Höhen(2) = Nothing
      _Punkt_Lagen(0) = Nothing : _Punkt_Lagen(1) = Nothing : _Punkt_Lagen(2) = Nothing

    End If

    Select Case Nur_Seite_n
      Case 0, 2
      ' Reaching the label skips the page 2 block, so only Nur_Seite_n = 1 with Reset False skips
      ' it.
      Case Else : If Reset = False Then GoTo Nicht_überspringen
    End Select


    _Zuletzt_Selektiertes_Control = Nothing


    txtPNR_N.Value = Nothing
    txtAnzahlBogenpunkte.Value = Nothing
    txtBogenlänge.Value = Nothing
    txtSY.Value = Nothing
    txtABM.Value = Nothing
    txtDES.Value = Nothing
    txtGST.Value = Nothing
    txtKST.Value = Nothing


    cmbOA.SelectedIndex = 0
    cmbNeupunktArt.SelectedIndex = 0

    lbYXZ.Text = ""

    txtPNR_N.LabelForeColor = Color.Black

Nicht_überspringen:

    ' A full reset also replaces the calculation object and returns to the first page and the
    ' first point field.
    If Reset Then
      _Zuletzt_Selektiertes_Control = Nothing
      _Berechnung = New Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung

      DetailView1.CurrentPageIndex = 0
      DetailView1.SelectedItem = txtPNR_1 : txtPNR_1.SetFocus()
    End If



  End Sub


  ''' <summary>
  ''' Resolves one point number into a point, position and height. The three ByRef slots are written
  ''' directly. Every exit clears _txtPNR_LostFocus_läuft, so nested focus events during dialogs do
  ''' nothing.
  ''' </summary>
  Private Sub txtPNR_LostFocus(txtPNR_Control As Resco.Controls.DetailView.Item, Header_X As Resco.Controls.DetailView.Item, Header_Y As Resco.Controls.DetailView.Item, txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)
    If _txtPNR_LostFocus_läuft Then Exit Sub
    _txtPNR_LostFocus_läuft = True

    If _Bearbeiten_Modus = False Then 'Wenn Formular grad sichtbar gemacht wird, wird LostFocusEvent gesendet, deshalb nicht auf FormVisible abfragen
      If _Verarbeite_Tastendruck Then _txtPNR_LostFocus_läuft = False : Exit Sub
      If Visible = False Then _txtPNR_LostFocus_läuft = False : Exit Sub
    End If
    ' While a point number is being completed, leaving the field must not start a lookup.
    If _PNR_wird_vervollständigt Then _txtPNR_LostFocus_läuft = False : Exit Sub

    Header_X.Label = "" : Header_Y.Label = ""

    Header_X.LabelBackColor = Color.Transparent
    Header_Y.LabelBackColor = Color.Transparent

    Dim PNR As String
    Try
      ' Stores the trimmed text as the value. If the field rejects it, the old value stays.
      txtPNR_Control.Value = txtPNR_Control.Text.Trim
    Catch ex As Exception

    End Try
    ' An empty field becomes "0". That counts as "no point", so the slots are cleared and the
    ' method returns before any lookup.
    If txtPNR_Control.Text = "" Then txtPNR_Control.Value = "0"

      Punkt_Objekt = Nothing
      Punkt_Objekt_Lage = Nothing
      Punkt_Objekt_Höhe = Nothing

      If txtPNR_Control.Text.Trim = "0" Then _txtPNR_LostFocus_läuft = False : Exit Sub

      PNR = CStr(txtPNR_Control.Value)

      Dim Punkt_gefunden As Punkt
      Dim punkt_index As Integer = -1
      Punkt_gefunden = Ermittle_Punkt_zu_PNR(PNR, punkt_index)
    If Punkt_gefunden IsNot Nothing Then
      Punkt_Objekt = Punkt_gefunden
      ' Tag chooses the source: False, as set by Leeren, gives the current position and height,
      ' and True gives the old ones.
      If Not txtPNR_Control.Tag Then
          Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
        Else
          Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
        End If
        

      End If


      ' An unknown number can be entered as a new point. If the user declines, the field goes back
      ' to "0" and stays focused.
      If Punkt_Objekt Is Nothing Then
      If Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Punkt, Nothing) = False Then
        txtPNR_Control.Value = "0"
        DetailView1.SelectedItem = txtPNR_Control
        txtPNR_Control.SetFocus()
        _txtPNR_LostFocus_läuft = False
        Exit Sub
      End If

        Dim NeuPunkt_aus_Aufmaß As Punkt
        NeuPunkt_aus_Aufmaß = New Punkt()
      NeuPunkt_aus_Aufmaß.Punktnummer = txtPNR_Control.Text
      NeuPunkt_aus_Aufmaß.Lagen(0).Lagestatus = _Default_LST
      ' A new point may have no height entry, so its status is set only if one exists.
      If NeuPunkt_aus_Aufmaß.Höhen.Count > 0 Then NeuPunkt_aus_Aufmaß.Höhen(0).Höhenstatus = _Default_HST

        myfrmPunktBearbeitung.ReInit(NeuPunkt_aus_Aufmaß, 0, Nothing, False, False)
      If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
          Punkt_Objekt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
        ' The first position and first height of the edited point fill the slots. With no heights,
        ' the height slot stays Nothing and Berechnen uses 0 for it.
        Punkt_Objekt_Lage = Punkt_Objekt.Lagen(0)
        If Punkt_Objekt.Höhen.Count > 0 Then Punkt_Objekt_Höhe = Punkt_Objekt.Höhen(0) Else Punkt_Objekt_Höhe = Nothing

          Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)


          _Verarbeite_Tastendruck = True 'sonst wird im FocusEvent vom nächsten Control wieder der LostFocusEvent aufgerufen
      DetailView1.SelectedItem = txtPNR_Control_nach_OK
          _Verarbeite_Tastendruck = False : txtPNR_Control_nach_OK.SetFocus()

      Else
        txtPNR_Control.Value = "0"
        DetailView1.SelectedItem = txtPNR_Control
        txtPNR_Control.SetFocus()
      End If

      ElseIf Punkt_Objekt_Lage Is Nothing Then
      If Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Lage, Nothing) = False Then
        txtPNR_Control.Value = "0"
        DetailView1.SelectedItem = txtPNR_Control
        txtPNR_Control.SetFocus()
        _txtPNR_LostFocus_läuft = False
        Exit Sub
      End If


        Dim NeuPunkt_aus_Aufmaß As Punkt
        NeuPunkt_aus_Aufmaß = New Punkt()
      NeuPunkt_aus_Aufmaß.Punktnummer = txtPNR_Control.Text
      NeuPunkt_aus_Aufmaß.Lagen(0).Lagestatus = _Default_LST
      If NeuPunkt_aus_Aufmaß.Höhen.Count > 0 Then NeuPunkt_aus_Aufmaß.Höhen(0).Höhenstatus = _Default_HST

        myfrmPunktBearbeitung.ReInit(NeuPunkt_aus_Aufmaß, 1, Nothing, False, False)
      If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
        Dim Lage_Objekt As Lage
        Lage_Objekt = myfrmPunktBearbeitung.EinzelLage_aus_Dialog

        Punkt_Objekt.Lagen.Add(Lage_Objekt)
        Punkt_Objekt_Lage = Lage_Objekt

        Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)

      Else
        txtPNR_Control.Value = "0"
        DetailView1.SelectedItem = txtPNR_Control
        txtPNR_Control.SetFocus()
        _txtPNR_LostFocus_läuft = False
        Exit Sub
      End If

    End If

    ' Shows the resolved number and writes the position into the Y and X headers. Nothing is shown
    ' when the lookup or the dialog gave no point.
    If Punkt_Objekt IsNot Nothing Then
    txtPNR_Control.Value = Punkt_Objekt.Punktnummer
      PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
      PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
    End If

    _txtPNR_LostFocus_läuft = False

  End Sub

  ''' <summary>
  ''' Maps each point field to its header pair, to the control focused after a dialog OK, and to its
  ''' slot index. Array elements are passed ByRef, so the inner method fills _Punkt, _Punkt_Lagen
  ''' and _Punkt_Höhen itself. Berechnen runs after every field, and the sender is kept for
  ''' Nächstes_Control.
  ''' </summary>
  Private Sub txtPNR_LostFocus(sender As System.Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.LostFocus, txtPNR_2.LostFocus, txtPNR_3.LostFocus
    If Object.ReferenceEquals(sender, txtPNR_1) Then
      txtPNR_LostFocus(txtPNR_1, Header1Pkt_X, Header1Pkt_Y, txtPNR_2, _Punkt(0), _Punkt_Lagen(0), _Punkt_Höhen(0))
    ElseIf Object.ReferenceEquals(sender, txtPNR_2) Then
      txtPNR_LostFocus(txtPNR_2, Header2Pkt_X, Header2Pkt_Y, txtPNR_3, _Punkt(1), _Punkt_Lagen(1), _Punkt_Höhen(1))
    Else
      txtPNR_LostFocus(txtPNR_3, Header3Pkt_X, Header3Pkt_Y, cmdSeiteWechseln, _Punkt(2), _Punkt_Lagen(2), _Punkt_Höhen(2))
    End If
    Berechnen()

    _Zuletzt_Selektiertes_Control = sender

  End Sub


  ''' <summary>
  ''' A click on the X or Y header of a row opens the details of that row's point. This needs both a
  ''' point and a position.
  ''' </summary>
  Private Sub HeaderPkt_XY_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_X.Clicked, Header2Pkt_X.Clicked, Header3Pkt_X.Clicked, Header1Pkt_Y.Clicked, Header2Pkt_Y.Clicked, Header3Pkt_Y.Clicked, _
  Header1Pkt_X.LabelClicked, Header2Pkt_X.LabelClicked, Header3Pkt_X.LabelClicked, Header1Pkt_Y.LabelClicked, Header2Pkt_Y.LabelClicked, Header3Pkt_Y.LabelClicked

    Dim _Momentaner_Punkt As Punkt
    Dim _Momentane_Höhe As Höhe
    Dim _Momentane_Lage As Lage
    Dim _Textbox As ItemTextBox_MideVo

    If Object.ReferenceEquals(sender, Header1Pkt_X) OrElse Object.ReferenceEquals(sender, Header1Pkt_Y) Then
      _Momentaner_Punkt = _Punkt(0) : _Momentane_Lage = _Punkt_Lagen(0) : _Momentane_Höhe = _Punkt_Höhen(0) : _Textbox = txtPNR_1

    ElseIf Object.ReferenceEquals(sender, Header2Pkt_X) OrElse Object.ReferenceEquals(sender, Header2Pkt_Y) Then
      _Momentaner_Punkt = _Punkt(1) : _Momentane_Lage = _Punkt_Lagen(1) : _Momentane_Höhe = _Punkt_Höhen(1) : _Textbox = txtPNR_2
    Else
      _Momentaner_Punkt = _Punkt(2) : _Momentane_Lage = _Punkt_Lagen(2) : _Momentane_Höhe = _Punkt_Höhen(2) : _Textbox = txtPNR_3
    End If

    Dim gelöscht As Boolean

    If _Momentaner_Punkt IsNot Nothing AndAlso _Momentane_Lage IsNot Nothing Then
      Punktdetails_anzeigen(_Momentaner_Punkt, _Momentane_Lage, _Momentane_Höhe, gelöscht)

      ' If the detail dialog reports a deletion, all three header rows are redrawn from the
      ' current position slots, not just the clicked row.
      If gelöscht Then

        PNR_Eingabefeld_PunktInfo(Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
        PNR_Eingabefeld_PunktInfo(Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))

        PNR_Eingabefeld_PunktInfo(Header2Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
        PNR_Eingabefeld_PunktInfo(Header2Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))

        PNR_Eingabefeld_PunktInfo(Header3Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))
        PNR_Eingabefeld_PunktInfo(Header3Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))
      End If
      DetailView1.Focus()

      ' Afterwards the focus returns to the point number field of the clicked row.
      DetailView1.SelectedItem = _Textbox
      DirectCast(_Textbox, Resco.Controls.DetailView.Item).SetFocus()
    End If



  End Sub

#End Region


#Region "Berechnung"



  ''' <summary>
  ''' Needs all three points. Point 1 is the arc start BA, point 2 the middle BM, and point 3 the
  ''' end BE. A missing point clears the result labels. A missing position only ends the run and
  ''' leaves the labels as they are.
  ''' </summary>
  Private Sub Berechnen()
    If _Berechnung_läuft Then Exit Sub
    _Berechnung_läuft = True

    If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing OrElse _Punkt(2) Is Nothing Then GoTo Exit_Function
    If _Punkt_Lagen(0) Is Nothing Then GoTo Exit_Berechnung_läuft
    If _Punkt_Lagen(1) Is Nothing Then GoTo Exit_Berechnung_läuft
    If _Punkt_Lagen(2) Is Nothing Then GoTo Exit_Berechnung_läuft

    _Berechnung = New Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung

    If _Punkt_Höhen(0) Is Nothing Then
      ' Ortho takes Y before X. A point without a height uses 0 as its third value.
      _Berechnung.BA = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, 0)
    Else
      _Berechnung.BA = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, _Punkt_Höhen(0).ci)
    End If

    If _Punkt_Höhen(1) Is Nothing Then
      _Berechnung.BM = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, 0)
    Else
      _Berechnung.BM = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, _Punkt_Höhen(1).ci)
    End If

    If _Punkt_Höhen(2) Is Nothing Then
      _Berechnung.BE = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, 0)
    Else
      _Berechnung.BE = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, _Punkt_Höhen(2).ci)
    End If

    ' The first run, as Kreisbogenberechnung, gives the arc length and both computed radii for the
    ' labels.
    _Berechnung.Typ = Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung.Typen.Kreisbogenberechnung
    _Berechnung.Init()
    _Berechnung.Berechnen()

    lbBogenlänge.Value = _Berechnung.Bogenlänge.ToString("0.000")
    lbR1.Value = _Berechnung.RadiusGerechnetBA.ToString("0.000")
    lbR2.Value = _Berechnung.RadiusgerechnetBE.ToString("0.000")

    ' Not binds looser than =, so count mode applies when the count differs from the last run or
    ' the length equals the last length. Only a changed length with an unchanged count gives
    ' Sehnenberechnung from that length. For example, last values 4 and 12.345, with the length
    ' set to 10 and the count left at 4, give a chord run with 10.
    If Not txtAnzahlBogenpunkte.Value = _Letzte_Anzahl OrElse txtBogenlänge.Value = _Letzte_Bogenlänge Then
      _Berechnung.Typ = Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung.Typen.Kreisbogenberechnung
      _Berechnung.Zwischenpunktanzahl = CInt(txtAnzahlBogenpunkte.Value)
    Else
      _Berechnung.Typ = Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung.Typen.Sehnenberechnung
      _Berechnung.Bogenlänge = CDbl(txtBogenlänge.Value)
    End If
    _Berechnung.Init()
    _Berechnung.Berechnen()

    txtAnzahlBogenpunkte.Value = _Berechnung.Zwischenpunktanzahl
    txtBogenlänge.Value = _Berechnung.Bogenlänge.ToString("0.000")

    ' The length is stored after rounding through the same "0.000" format as the field. An
    ' untouched field then compares equal on the next run, and the count drives the calculation
    ' again.
    _Letzte_Anzahl = _Berechnung.Zwischenpunktanzahl
    _Letzte_Bogenlänge = CDbl(_Berechnung.Bogenlänge.ToString("0.000"))

    GoTo Exit_Berechnung_läuft

 
' Reached only when a point is missing. It falls through to clear the guard flag.
Exit_Function:
    lbR1.Text = ""
    lbR2.Text = ""
    lbBogenlänge.Text = ""

Exit_Berechnung_läuft:
    _Berechnung_läuft = False
  End Sub


#End Region


End Class
