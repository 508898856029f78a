''' <summary>
''' Shows a dialog with one labelled entry row per caption, stacked in a scrollable panel, with OK
''' and Cancel buttons, and reports the choice through the public DialogResult field. The
''' constructor builds the rows and optionally prefills them. It then narrows the layout on portrait
''' screens, applies scaling, wires focus and key handlers to every row, and sizes the panel to show
''' at most six rows. The key handlers move focus down the rows to OK and up the rows to Cancel, and
''' the two buttons hand focus back to the row list at its ends. Text_eingegeben reads the entries
''' back in row order.
''' </summary>
Public Class ctrlInputbox_Liste
    Private _Feld_Beschriftungen As List(Of String)
    ''' <summary>
    ''' Stays None until one of the click handlers sets it to OK or Cancel; nothing in this class
    ''' resets it or closes the control.
    ''' </summary>
    Public DialogResult As DialogResult = DialogResult.None

    ''' <summary>
    ''' Every panel control is cast to the row type, so any other control added to TouchPanel1 would
    ''' throw here; the order matches the captions because rows are added in that order.
    ''' </summary>
    Public ReadOnly Property Text_eingegeben() As List(Of String)
        Get
            Dim Liste As New List(Of String)
            For Each CTRL As ctrlInputbox_Liste_Einzeleingabe In TouchPanel1.Controls
                Liste.Add(CTRL.Texteingabe)
            Next
            Return Liste
        End Get
    End Property

    ''' <summary>
    ''' Text_Vorbelegungen is read with the same index as the captions, so when given it must have
    ''' at least as many entries or the loop throws; an empty caption list gives no rows and a panel
    ''' height of 0.
    ''' </summary>
    Public Sub New(ByVal Titel As String, ByVal Feld_Beschriftungen As List(Of String), Optional ByVal Text_Vorbelegungen As List(Of String) = Nothing)
        MyBase.New()

        Dim Einzelfeld As ctrlInputbox_Liste_Einzeleingabe
        Dim Anzahl_Eingabefelder, Max_Feldhöhe, i As Integer
        Dim CTRL_einzelfeld As ctrlInputbox_Liste_Einzeleingabe

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _Feld_Beschriftungen = Feld_Beschriftungen
        lbTitel.Text = Titel

        For i = 0 To Feld_Beschriftungen.Count - 1
            Einzelfeld = New ctrlInputbox_Liste_Einzeleingabe(Feld_Beschriftungen(i))
            Einzelfeld.Width = Me.Width - 10
            Einzelfeld.Height = 30
            If Not Text_Vorbelegungen Is Nothing Then
                Einzelfeld.Texteingabe = Text_Vorbelegungen(i)
            End If
            Einzelfeld.TextBox1.Beschreibung_OnScreen_Tastatur = Feld_Beschriftungen(i)
            TouchPanel1.Controls.Add(Einzelfeld)
            ' Rows are placed before scaling at i times 30, e.g. the third row (i = 2) sits at Top
            ' 60.
            TouchPanel1.Controls(TouchPanel1.Controls.Count - 1).Top = i * Einzelfeld.Height
        Next

        ' The 40-pixel reductions happen before Skalieren, so scaling works on the narrowed sizes.
        If Funktionen.ist_Hochformat_Bildschirm = True Then
            Me.Size = New System.Drawing.Size(240, 84)
            lbTitel.Width = lbTitel.Width - 40
            cmdOK.Left = cmdOK.Left - 40
            cmdAbbrechen.Left = cmdAbbrechen.Left - 40
            TouchPanel1.Width = TouchPanel1.Width - 40
            For Each Einzelfeld_Pocket_PC As ctrlInputbox_Liste_Einzeleingabe In TouchPanel1.Controls
                Einzelfeld_Pocket_PC.Width = Einzelfeld_Pocket_PC.Width - 40
                Einzelfeld_Pocket_PC.TextBox1.Width = Einzelfeld_Pocket_PC.TextBox1.Width - 40
            Next
        End If

        ' Rows are scaled here, so heights read after this line are scaled values.
        Funktionen.Skalieren(Me, 0, 0)

        Dim zu_prüfen As GEO_mobile.ctrlInputbox_Liste_Einzeleingabe
        Max_Feldhöhe = 0
        For Each zu_prüfen In TouchPanel1.Controls
            zu_prüfen.Fontgröße_zurücksetzen()
            AddHandler zu_prüfen.TextBox1.GotFocus, AddressOf TextBox_GotFocus
            AddHandler zu_prüfen.TextBox1.KeyDown, AddressOf TextBox_KeyDown

            ' Only the first row's scaled height is kept and used for every row; this holds
            ' because all rows were created 30 high.
            If Max_Feldhöhe = 0 Then
                Max_Feldhöhe = zu_prüfen.Height
            End If
        Next
        Anzahl_Eingabefelder = Feld_Beschriftungen.Count

        ' Beyond six fields the panel shows six rows and scrolls the rest, and each row and its
        ' text box lose 14 times the X scale factor in width.
        If Anzahl_Eingabefelder > 6 Then
            Anzahl_Eingabefelder = 6
            For Each CTRL_einzelfeld In TouchPanel1.Controls
                CTRL_einzelfeld.Width = CInt(CTRL_einzelfeld.Width - 14 * Skalierungsfaktor_X)
                CTRL_einzelfeld.TextBox1.Width = CInt(CTRL_einzelfeld.TextBox1.Width - 14 * Skalierungsfaktor_X)
            Next
        End If

        ' The form and buttons grow by the panel height minus one row: with rows 30 high and three
        ' fields, the panel becomes 90 and the form grows by 60.
        TouchPanel1.Height = Max_Feldhöhe * Anzahl_Eingabefelder
        Me.Height = Me.Height + (TouchPanel1.Height - Max_Feldhöhe)
        cmdOK.Top = cmdOK.Top + (TouchPanel1.Height - Max_Feldhöhe)
        cmdAbbrechen.Top = cmdOK.Top

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The sender is the row's inner TextBox; ScrollControlIntoView brings it into the visible
        ' part of the panel.
        TouchPanel1.ScrollControlIntoView(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' Returns the panel index of the row whose text box has focus, or -1 when no row has it, such
    ''' as while a button is focused.
    ''' </summary>
    Private Function Get_Einzeleingabe_mit_Fokus_Index() As Integer
        Dim i As Integer
        For i = 0 To TouchPanel1.Controls.Count - 1
            If TypeOf TouchPanel1.Controls(i) Is ctrlInputbox_Liste_Einzeleingabe Then
                If DirectCast(TouchPanel1.Controls(i), ctrlInputbox_Liste_Einzeleingabe).TextBox1.Focused = True Then Return i
            End If
        Next
        Return -1
    End Function

    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim i, Index As Integer
        Dim Textfeld_gefunden As Boolean

        If e.KeyCode = Keys.Escape Then
            cmdAbbrechen_Click(Nothing, Nothing)
            Exit Sub
        End If

        ' Return with a single field confirms at once; with more fields Return behaves like Down.
        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Down Then
            If e.KeyCode = Keys.Return Then
                If _Feld_Beschriftungen.Count = 1 Then
                    cmdOK_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If

            Textfeld_gefunden = False
            Index = Get_Einzeleingabe_mit_Fokus_Index()
            If Index >= 0 Then
                ' From the last row the loop finds nothing, so focus passes to OK below.
                For i = Index + 1 To TouchPanel1.Controls.Count - 1
                    If TypeOf TouchPanel1.Controls(i) Is ctrlInputbox_Liste_Einzeleingabe Then
                        TouchPanel1.Controls(i).Focus()
                        Textfeld_gefunden = True
                        Exit For
                    End If
                Next
            End If

            If Textfeld_gefunden = False Then cmdOK.Focus()

        ElseIf e.KeyCode = Keys.Up Then
            Textfeld_gefunden = False
            Index = Get_Einzeleingabe_mit_Fokus_Index()
            ' Index > 0 excludes the first row and the -1 no-focus case, both of which send focus
            ' to Cancel.
            If Index > 0 Then
                For i = Index - 1 To 0 Step -1
                    If TypeOf TouchPanel1.Controls(i) Is ctrlInputbox_Liste_Einzeleingabe Then
                        TouchPanel1.Controls(i).Focus()
                        Textfeld_gefunden = True
                        Exit For
                    End If
                Next
            End If

            If Textfeld_gefunden = False Then cmdAbbrechen.Focus()
        End If
    End Sub

    Public Sub Start()
        Funktionen.Aktiviere_MDI_Hauptfenster_x86()
        ' Focusing the panel rather than a row leaves the first key press to the panel.
        TouchPanel1.Focus()
    End Sub

    ''' <summary>
    ''' Up from OK returns to the last row, closing the loop that Down from the last row opened.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdOK.KeyDown
        If e.KeyCode = Keys.Down Then
            cmdAbbrechen.Focus()
        ElseIf e.KeyCode = Keys.Up Then
            Dim i As Integer
            For i = TouchPanel1.Controls.Count - 1 To 0 Step -1
                If TypeOf TouchPanel1.Controls(i) Is ctrlInputbox_Liste_Einzeleingabe Then
                    TouchPanel1.Controls(i).Focus()
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub cmdAbbrechen_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdAbbrechen.KeyDown
        ' Down from Cancel wraps back to the first row.
        If e.KeyCode = Keys.Down Then
            For i As Integer = 0 To TouchPanel1.Controls.Count - 1
                If TypeOf TouchPanel1.Controls(i) Is ctrlInputbox_Liste_Einzeleingabe Then
                    TouchPanel1.Controls(i).Focus()
                    Exit For
                End If
            Next
        ElseIf e.KeyCode = Keys.Up Then
            cmdOK.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Setting Handled keeps the button from also treating Escape or Enter as its own key press;
    ''' Enter triggers whichever button is focused.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmdOK.KeyPress, cmdAbbrechen.KeyPress
        If e.KeyChar = ChrW(27) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, Nothing)
        End If

        If e.KeyChar = ChrW(13) Then
            e.Handled = True
            If cmdAbbrechen.Focused = True Then
                cmdAbbrechen_Click(Nothing, Nothing)
            Else
                cmdOK_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Only records the result; no window is closed here.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Also runs for the two buttons' KeyDown, alongside their own handlers above.
    ''' </summary>
    Private Sub ctrlInputbox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, cmdOK.KeyDown, cmdAbbrechen.KeyDown
        'tab taste wird beim inputbox auf dem archiv screen mißbraucht
        If e.KeyCode <> Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(IIf(e.Shift = True, "+", "").ToString & "{TAB}")
            Exit Sub
        End If

        ' The mapped F10 key confirms only while OK is enabled.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled = True Then
                cmdOK_Click(cmdOK, New EventArgs)
                Exit Sub
            End If
        End If
    End Sub

End Class
