''' <summary>
''' A user control for entering two measured distances, Anlegemaß and Endmaß, and comparing them
''' with a computed distance passed to the constructor. The constructor fills both text boxes with
''' three-decimal values and refreshes the derived labels, and every later text change refreshes
''' them again. Key handlers limit input to digits, one point and a leading minus, and move focus
''' round a fixed ring of the two boxes and two buttons. OK and Cancel only set the public
''' DialogResult field.
''' </summary>
Public Class ctrlAchsabsteckung_Maße
  Public DialogResult As DialogResult = Nothing
  ''' <summary>
  ''' Double.MinValue means no computed distance, and aktualisiere_gerechnetes_Endmaß then shows "-"
  ''' in all three derived labels.
  ''' </summary>
  Private _Strecke_gerechnet As Double = Double.MinValue

#Region "Properties"
  ''' <summary>
  ''' Parsed from the text on each read, so an empty, ".", "-" or unparseable entry yields 0.
  ''' </summary>
  Public ReadOnly Property Anlegemaß As Double
    Get
      Return ctrlAchsabsteckung_Maße.TextBox_getDouble(Me.txtAnlegemaß)
    End Get
  End Property
  Public ReadOnly Property Endmaß As Double
    Get
      Return ctrlAchsabsteckung_Maße.TextBox_getDouble(Me.txtEndmaß)
    End Get
  End Property
#End Region


  Public Sub New(ByVal Anlegemaß As Double, ByVal Endmaß As Double, ByVal Strecke_gerechnet As Double)
    ' Da dieser Aufruf vom Windows Form-Designer benötigt wird.
    InitializeComponent()

    'Initialisiere Control
    Skalieren(Me, 0, 0)
    ' The format may use a comma; the field holds a point, which TextBox_getDouble reads with the
    ' invariant culture.
    Me.txtAnlegemaß.Text = ctrlAchsabsteckung_Maße.TextBox_Formatierung(Anlegemaß).Replace(",", ".")
    Me.txtEndmaß.Text = ctrlAchsabsteckung_Maße.TextBox_Formatierung(Endmaß).Replace(",", ".")

    Me._Strecke_gerechnet = Strecke_gerechnet

    ' Setting the texts above already fired TextChanged, but _Strecke_gerechnet was still MinValue
    ' then, so this call is what fills the labels with real values.
    aktualisiere_gerechnetes_Endmaß()
  End Sub
  Public Sub Start()
    Me.txtAnlegemaß.Focus()
  End Sub

#Region "Tastatur-Eingaben steuern"
  ''' <summary>
  ''' Enter on a focused button is not taken here, so it reaches the button itself.
  ''' </summary>
  Public Sub ctrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, DetailView1.KeyPress, cmdAbbrechen.KeyPress, cmdOK.KeyPress, txtAnlegemaß.KeyPress, txtEndmaß.KeyPress
    If e.KeyChar = ChrW(Keys.Escape) Then
      e.Handled = True
      cmdAbbrechen_Click(Nothing, Nothing)
    End If

    'Taset Return (Enter)
    If e.KeyChar = ChrW(Keys.Return) AndAlso _
     Not Me.cmdOK.Focused AndAlso Not Me.cmdAbbrechen.Focused Then   'Ausnahme, wenn Maus auf einer Schaltfläche steht, fand ich bei der PDA-Nutzung sinnvoll
      e.Handled = True
      Nächstes_Control()
    End If
  End Sub
  ''' <summary>
  ''' Focus ring: Anlegemaß, Endmaß, OK, Abbrechen, back to Anlegemaß; if none of them has focus,
  ''' nothing moves.
  ''' </summary>
  Private Sub Nächstes_Control()
    If Me.txtAnlegemaß.Focused Then
      Me.txtEndmaß.Focus()
    ElseIf Me.txtEndmaß.Focused Then
      Me.cmdOK.Focus()
    ElseIf Me.cmdOK.Focused Then
      Me.cmdAbbrechen.Focus()
    ElseIf Me.cmdAbbrechen.Focused Then
      Me.txtAnlegemaß.Focus()
    End If
  End Sub

  Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
    Me.DialogResult = DialogResult.OK
  End Sub
  Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbbrechen.Click
    Me.DialogResult = DialogResult.Cancel
  End Sub

  Public Sub ctrl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmdAbbrechen.KeyDown, cmdOK.KeyDown, MyBase.KeyDown, DetailView1.KeyDown, txtAnlegemaß.KeyDown, txtEndmaß.KeyDown
    ' A key whose cleaned code equals the tab code but is not the real Tab key is sent again as
    ' Tab, keeping Shift.
    If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
      e.Handled = True
      Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")  'Abfangen des Tab-Tasten Problems
    ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
      e.Handled = True
      If Me.cmdOK.Enabled Then cmdOK_Click(Me.cmdOK, New EventArgs) : Exit Sub
    ElseIf e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
      e.Handled = True
      Nächstes_Control()
    ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
      e.Handled = True
      ' Up and Shift+Tab walk the same ring as Nächstes_Control, but backwards.
      If Me.txtAnlegemaß.Focused Then Me.cmdAbbrechen.Focus() : Exit Sub
      If Me.txtEndmaß.Focused Then Me.txtAnlegemaß.Focus() : Exit Sub
      If Me.cmdOK.Focused Then Me.txtEndmaß.Focus() : Exit Sub
      If Me.cmdAbbrechen.Focused Then Me.cmdOK.Focus() : Exit Sub
    End If
  End Sub

  Private Sub txtSRZ_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtAnlegemaß.GotFocus, txtEndmaß.GotFocus
    CType(sender, MideVo_Controls.Textbox_MideVo).SelectAll()
  End Sub
  ''' <summary>
  ''' Digits and backspace pass, a point only while the text has none, and any other key is dropped.
  ''' </summary>
  Private Sub txtSRZ_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtAnlegemaß.KeyPress, txtEndmaß.KeyPress
    Dim txt As MideVo_Controls.Textbox_MideVo = CType(sender, MideVo_Controls.Textbox_MideVo)

    Select Case Char.ToLower(e.KeyChar)
      Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
        'ok
      Case "."c
        With txt
          If .Text.Contains(".") Then e.Handled = True 'Falls Punkt, dann nur einen zulassen.
        End With
      Case "-"c
        With txt
          e.Handled = False
          ' A minus is allowed when the whole text is selected, since it replaces everything;
          ' otherwise only at position 0 and only if no minus is present yet.
          If .SelectionLength <> .Text.Length Then
            If .Text.Contains("-") Then
              e.Handled = True  'wenn mehr als einmal, dann ist es nur erlaubt, wenn alles selektiert wurde
            ElseIf .SelectionStart <> 0 Then
              e.Handled = True  'Minus nur am Anfang erlaubt
            End If
          End If
        End With
      ' The comma is swallowed and a point is sent instead, which then passes through the point
      ' rule above.
      Case ","c
        e.Handled = True
        Funktionen.SendKeys(".")
      Case ChrW(Keys.Back)    'Rückschritt-Taste
        'ok
      Case Else
        'Nicht erlaubt
        e.Handled = True
    End Select
  End Sub

  Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtAnlegemaß.LostFocus, txtEndmaß.LostFocus
    Dim txt As MideVo_Controls.Textbox_MideVo = CType(sender, MideVo_Controls.Textbox_MideVo)

    ' Empty boxes stay empty; otherwise the entry is rewritten to three decimals, e.g. "2.5"
    ' becomes "2.500" and "." becomes "0.000".
    If txt.Text.Trim <> Nothing Then
      txt.Text = ctrlAchsabsteckung_Maße.TextBox_Formatierung(ctrlAchsabsteckung_Maße.TextBox_getDouble(txt)).Replace(",", ".")
    End If
  End Sub

  ''' <summary>
  ''' Invariant culture, so only a point is read as the decimal separator.
  ''' </summary>
  Private Shared Function TextBox_getDouble(ByVal txtbox As MideVo_Controls.Textbox_MideVo) As Double
    Dim d As Double

    Try
      'Eingabe auslesen
      If txtbox.Text.Trim <> String.Empty AndAlso _
         txtbox.Text.Trim <> "." AndAlso _
         txtbox.Text.Trim <> "-" Then d = Double.Parse(txtbox.Text, System.Globalization.CultureInfo.InvariantCulture)
    Catch ex As Exception
      d = 0
    End Try
    Return d
  End Function
  Private Shared Function TextBox_Formatierung(ByVal Wert As Double) As String
    ' Uses the current culture, which is why callers replace a comma with a point.
    Return Wert.ToString("0.000")
  End Function
#End Region

  ''' <summary>
  ''' Example: computed 10.000 and Anlegemaß 0.250 give 10.250; Endmaß 10.240 then gives a
  ''' difference of 0.010.
  ''' </summary>
  Private Sub aktualisiere_gerechnetes_Endmaß()
    If Me._Strecke_gerechnet = Double.MinValue Then
      Me.itmMaß_E_gerechnet.Text = "-"
      Me.ItemdSerl.Text = "-"
      Me.ItemdSist.Text = "-"
    Else
      Me.itmMaß_E_gerechnet.Text = (Me._Strecke_gerechnet + Me.Anlegemaß).ToString("0.000")
      Me.ItemdSerl.Text = Fehlergrenzen.ermittle_Fehlergrenze(Me._Strecke_gerechnet, Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert).ToString("0.###")
      ' Nothing compares as 0 here, so an empty or zero Endmaß shows 0.000 rather than a
      ' difference.
      If Me.Endmaß <> Nothing Then
        Me.ItemdSist.Text = ((Me._Strecke_gerechnet + Me.Anlegemaß) - Me.Endmaß).ToString("0.000")
      Else
        Me.ItemdSist.Text = 0.ToString("0.000")
      End If
    End If
  End Sub


  ''' <summary>
  ''' Keeps the derived labels in step with each keystroke in either box.
  ''' </summary>
  Private Sub txtMaß_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEndmaß.TextChanged, txtAnlegemaß.TextChanged
    aktualisiere_gerechnetes_Endmaß()
  End Sub
End Class
