' Extends the DetailView with keyboard and touch handling for its items. Enter on a button-like
' link item raises its click, Alt plus a letter switches tabs through Funktionen, Enter toggles a
' combobox on key-up, and Space flips a checkbox. A click, or the key mapped to Taste_SCROLLLOCK,
' opens an on-screen keyboard through Funktionen.Bildschirmtastatur_anzeigen for text and numeric
' items. The result is written back, and plus, minus or Enter may be replayed with SendKeys. The
' click handler and ItemGotFocus share _DetailView_MideVo_ItemGotFocus_Deselektieren, so that
' refocusing an item from code is not undone by the deselection rule. Page changes are refused for
' disabled tabs and otherwise can move focus to the top of the new tab.
Option Explicit On
Option Strict On

Imports Resco.Controls.DetailView
Imports System.Runtime.InteropServices


Public NotInheritable Class DetailView_MideVo
    Inherits Resco.Controls.DetailView.DetailView

    Public Property GradientColor_erzwingen As Boolean = False

    '---
    Public Key_handled As Boolean
    ''' <summary>
    ''' Read only by the Scroll-Lock keyboard handler: when true, an Enter is sent to the item after
    ''' the on-screen keyboard closes, but only if the flag returned by the keyboard call is false.
    ''' </summary>
    Public OnScreen_Tastatur_ENTER_nach_OK_senden As Boolean = True

    ''' <summary>
    ''' Item that was selected when the last key went down. OnKeyUp toggles a combobox only if that
    ''' same item is still selected, so an Enter that moved the selection onto a combobox does not
    ''' also open it.
    ''' </summary>
    Dim _Item_KeyDown As Item = Nothing

    ''' <summary>
    ''' While true, ItemGotFocus deselects text and numeric items in the alle_Felder keyboard mode.
    ''' The click handler sets it false around its own SelectedItem and SetFocus calls, so the item
    ''' it chooses stays selected.
    ''' </summary>
    Dim _DetailView_MideVo_ItemGotFocus_Deselektieren As Boolean = True

    Private _automatisch_erstes_Item_nach_Reiterwechsel_fokussieren As Boolean = True

    ''' <summary>
    ''' Index of the last page OnPageChanged acted on. It starts at -1 so that a change to page 0 is
    ''' also treated as new.
    ''' </summary>
    Private _letzte_angezeigte_Seite As Integer = -1
    ''' <summary>
    ''' Reentrancy guard for the label-click path. It stays set while the selection-help key is sent
    ''' and DoEvents runs, so a click arriving meanwhile exits at once. The Catch also resets it.
    ''' </summary>
    Private _zeige_Auswahlhilfe As Boolean = False

    ''' <summary>
    ''' Dropdown editor taken from the base view in the constructor, which turns off its Enter-key
    ''' dropdown.
    ''' </summary>
    Private WithEvents _ComboBox_DV As DVComboBox = Nothing


    ''' <summary>
    ''' Forgets the key-down item, so a key-up after focus has left cannot toggle a combobox for a
    ''' key pressed earlier.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        '------------------------------
        _Item_KeyDown = Nothing
        MyBase.OnLostFocus(e)
        '------------------------------
    End Sub

    ''' <summary>
    ''' Forwards to the base only when an item is selected and it is not one of the custom text box,
    ''' combobox or link types. With no selected item, nothing is updated.
    ''' </summary>
    Public Sub UpdateControl()
        '----------------------
        'UpdateControl bleibt bei ItemTextBox_MideVo sehr oft in der Endlosschleife, deshalb deaktiviert
        '----------------------
        If SelectedItem IsNot Nothing AndAlso Not TypeOf SelectedItem Is ItemTextBox_MideVo AndAlso Not TypeOf SelectedItem Is ItemCombobox_MideVo AndAlso Not TypeOf SelectedItem Is ItemLink_MideVo Then
            MyBase.UpdateControl()
        End If
    End Sub


    ''' <summary>
    ''' Stores the selected item for OnKeyUp and then picks one of three cases. Enter on an enabled
    ''' button-like link raises its click directly and never reaches the base handler. With Alt, a
    ''' letter key is offered to Funktionen as a tab shortcut and is swallowed if a tab switched.
    ''' Every other key goes to the base.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        '----------------------
        'KeyDown
        '----------------------
        _Item_KeyDown = SelectedItem

        If e.KeyValue = System.Windows.Forms.Keys.Enter AndAlso TypeOf SelectedItem Is ItemLink_MideVo AndAlso SelectedItem.Enabled AndAlso DirectCast(SelectedItem, ItemLink_MideVo).ButtonLike Then

            Key_handled = True
            SelectedItem.OnClicked(SelectedItem, New Resco.Controls.DetailView.ItemEventArgs)

        ElseIf e.Alt Then
            Dim taste As String
            If e.KeyValue >= CInt(Keys.A) AndAlso e.KeyValue <= CInt(Keys.Z) Then
                ' Keys.A to Keys.Z share their values with the uppercase letters. For example,
                ' Alt+R gives KeyValue 82, ChrW gives "R", and the lookup uses "r".
                taste = ChrW(e.KeyValue).ToString.ToLower
                If Funktionen.Detailview_Reiter_per_Tastendruck_wechseln(Me, taste) Then
                    Key_handled = True
                    Exit Sub
                End If
            End If
            MyBase.OnKeyDown(e)

        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub

    ''' <summary>
    ''' The base runs first. Then Enter toggles the dropdown of a combobox, but only if that
    ''' combobox was already selected at key-down.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        '----------------------
        If e.KeyValue = System.Windows.Forms.Keys.Enter AndAlso SelectedItem Is _Item_KeyDown AndAlso TypeOf SelectedItem Is ItemCombobox_MideVo Then
            DirectCast(SelectedItem, ItemCombobox_MideVo).DroppedDown = Not DirectCast(SelectedItem, ItemCombobox_MideVo).DroppedDown
        End If
    End Sub

    ''' <summary>
    ''' Space inverts a selected checkbox and is marked handled, so the base does not process it as
    ''' well. Any other key, or Space on another item type, is passed on.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        '----------------------
        'Leertaste
        If (e.KeyChar.ToString = " ") AndAlso Me.SelectedItem IsNot Nothing AndAlso TypeOf (Me.SelectedItem) Is ItemCheckBox Then
            With DirectCast(Me.SelectedItem, ItemCheckBox)
                .Checked = Not (.Checked)
            End With
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub


    ''' <summary>
    ''' Reads SelectedItem rather than e.item. A combobox that gains focus is forced closed. In the
    ''' alle_Felder keyboard mode, with deselection not suspended, a text or numeric item is
    ''' deselected again. All exceptions are swallowed.
    ''' </summary>
    Private Sub DetailView_MideVo_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Me.ItemGotFocus
        Try
            '--------------------------------------------
            If TypeOf Me.SelectedItem Is ItemCombobox_MideVo Then
                '--------------------------------------------
                'GEO_mobile hat von sich aus gemerkt, dass das Combobox-Control (auch COMBO genannt) kein Control zum Editieren ist
                'Damit sich die ComboBox beim Editieren nicht öffnet, ist diese Anweisung (DroppedDown auf False setzen), hier leider notwendig
                '--------------------------------------------
                DirectCast(Me.SelectedItem, ItemCombobox_MideVo).DroppedDown = False
            ElseIf Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen <> Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso _DetailView_MideVo_ItemGotFocus_Deselektieren AndAlso Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen = Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.alle_Felder Then
                If TypeOf Me.SelectedItem Is ItemTextBox_MideVo OrElse TypeOf Me.SelectedItem Is ItemNumeric_MideVo Then
                    Me.SelectedItem = Nothing
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Damit ein neues Detailview beim Tab-Wechsel auch gleich oben fokussiert wird
    ''' </summary>
    ''' <remarks>
    ''' Es kann der ein-/ausschalt der Funktion sehr hilfreich sein
    ''' </remarks>
    Public Property automatisch_erstes_Item_nach_Reiterwechsel_fokussieren As Boolean
        Get
            Return _automatisch_erstes_Item_nach_Reiterwechsel_fokussieren
        End Get
        Set(value As Boolean)
            _automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = value
        End Set
    End Property

    ''' <summary>
    ''' Acts only when the index differs from the last one handled, so repeated notifications for
    ''' the same page do not move focus again. If the property above is on, Funktionen is asked to
    ''' focus an item on the current tab.
    ''' </summary>
    Protected Overrides Sub OnPageChanged(ByVal e As System.EventArgs)
        MyBase.OnPageChanged(e)
        '------------------------------
        If Me.CurrentPageIndex <> _letzte_angezeigte_Seite Then
            _letzte_angezeigte_Seite = Me.CurrentPageIndex
            If automatisch_erstes_Item_nach_Reiterwechsel_fokussieren Then
                Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me, True, False, Me.CurrentPageIndex)
            End If
        End If
        '------------------------------
    End Sub

    ''' <summary>
    ''' Switching to a page whose PagingItem is disabled is cancelled without calling the base
    ''' handler. e.NewPageIndex is used directly as an index into Pages.
    ''' </summary>
    Protected Overrides Sub OnPageChanging(ByVal e As Resco.Controls.DetailView.PageChangeEventArgs)
        '------------------------------
        'Seite nur switchen, wenn eingeschaltet (z.B. Datenbank oder Drucken)
        '------------------------------
        If Me.Pages(e.NewPageIndex).PagingItem.Enabled = False Then
            e.Cancel = True
        Else
            MyBase.OnPageChanging(e)
        End If
    End Sub


    ''' <summary>
    ''' Hit-tests the mouse position to find the clicked item; only enabled, bordered text or
    ''' numeric items react. A click in the value area opens the on-screen keyboard according to the
    ''' configured mode. A click in the label area selects the item and sends the key configured as
    ''' Taste_F4 to show the selection help. Errors are swallowed and only the guard is reset.
    ''' </summary>
    Private Sub Klick() Handles Me.Click
        Try
            '--------------------------------------------
            Dim x, y As Integer
            Dim item_now As Resco.Controls.DetailView.Item
            Dim _in_Labelbereich As Boolean

            Dim bildschirmtastatur_anwenden As Boolean = True

            Dim bildschirmtastatur_anzeigen_klick_in_ListControl As Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen
            bildschirmtastatur_anzeigen_klick_in_ListControl = Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen

            If bildschirmtastatur_anzeigen_klick_in_ListControl = Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso bildschirmtastatur_anwenden = False Then
                Exit Sub
            End If

            ' MousePosition is in screen coordinates, so the view is treated as centred and half
            ' the size difference is subtracted. For example, a screen 480 wide and a view 400
            ' wide give x_offset = 40.
            Dim x_offset As Integer = CInt(((Funktionen.Bildschirm_width() - Me.Size.Width) / 2))
            Dim y_offset As Integer = CInt(((Funktionen.Bildschirm_height() - Me.Size.Height) / 2))

            ' In the point-editing form, both offsets are zeroed in portrait orientation, and only
            ' the horizontal one in landscape.
            If Me.Parent Is Globale_Objekte.myfrmPunktBearbeitung Then
                If Funktionen.ist_Hochformat_Bildschirm() Then
                    x_offset = 0
                    y_offset = 0
                Else
                    x_offset = 0
                End If
            End If

            'X und Y MAUSposition ab Ursprung (Links oben) des gesamten Bildschirms
            x = System.Windows.Forms.Control.MousePosition.X - x_offset
            y = System.Windows.Forms.Control.MousePosition.Y - y_offset

            item_now = Me.GetItemAtPoint(New Point(x, y)).item

            If item_now IsNot Nothing AndAlso item_now.Enabled AndAlso item_now.ItemBorder <> Resco.Controls.DetailView.ItemBorder.None Then
                If TypeOf (item_now) Is ItemTextBox_MideVo OrElse TypeOf (item_now) Is ItemNumeric_MideVo Then
                    _in_Labelbereich = False
                    ' The label area is the first LabelWidth pixels for LabelLeft, or the first
                    ' LabelHeight pixels for LabelTop, measured from the item bounds. For example,
                    ' with bounds X 10 and LabelWidth 80, x 60 is a label click and x 95 is a
                    ' value click. Other styles never count as label.
                    Dim _Bound As Rectangle = Me.GetItemBounds(item_now)

                    If item_now.Style = RescoItemStyle.LabelLeft Then
                        If x < _Bound.X + item_now.LabelWidth Then
                            _in_Labelbereich = True
                        End If
                    ElseIf item_now.Style = RescoItemStyle.LabelTop Then
                        If y < _Bound.Y + item_now.LabelHeight Then
                            _in_Labelbereich = True
                        End If
                    End If


                    If _in_Labelbereich = False Then
                        'Einbau PlusMinusTaste
                        '-------------------------------------
                        If bildschirmtastatur_anzeigen_klick_in_ListControl = Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                            'Ende
                            Exit Sub
                        ElseIf bildschirmtastatur_anzeigen_klick_in_ListControl = Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.nur_Textfelder Then
                            If TypeOf (item_now) Is ItemNumeric_MideVo OrElse (TypeOf (item_now) Is ItemTextBox_MideVo AndAlso DirectCast(item_now, ItemTextBox_MideVo).ist_PNR_Feld) Then
                                'Ende
                                Exit Sub
                            End If
                        End If

                        ' The surrounding overlay form is hidden while the keyboard is shown. It
                        ' is shown again afterwards even if the keyboard call throws, because the
                        ' inner Try swallows the error.
                        Dim _Origin_Form As MideVo_Controls.NorbeTia_OverlayForm = Funktionen.Parent_Overlayform(Me.Parent)
                        If _Origin_Form IsNot Nothing Then
                            _Origin_Form.Visible = False
                        End If
                        Try
                            Dim _ret_ok As Boolean
                            Dim _plusminus_ende As Boolean
                            Dim _plusminus_gedrueckt As Boolean

                            ' Only point-number text boxes pass the extra arguments through which
                            ' the keyboard reports plus or minus presses in _plusminus_gedrueckt
                            ' and _plusminus_ende. Numeric items pass their decimal places and
                            ' display format, and the result goes to Value rather than Text.
                            If TypeOf item_now Is ItemTextBox_MideVo Then
                                If DirectCast(item_now, ItemTextBox_MideVo).ist_PNR_Feld = True Then
                                    item_now.Text = CStr(Funktionen.Bildschirmtastatur_anzeigen(DirectCast(item_now, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, item_now.Text, True, 0, "{0}", True, _ret_ok, _plusminus_gedrueckt, _plusminus_ende))
                                Else
                                    item_now.Text = CStr(Funktionen.Bildschirmtastatur_anzeigen(DirectCast(item_now, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, item_now.Text, False, 0, "{0}", False, _ret_ok, False, False))
                                End If
                            Else
                                item_now.Value = Funktionen.Bildschirmtastatur_anzeigen(DirectCast(item_now, ItemNumeric_MideVo).Beschreibung_OnScreen_Tastatur, item_now.Text, True, DirectCast(item_now, ItemNumeric_MideVo).DecimalPlaces, DirectCast(item_now, ItemNumeric_MideVo).DisplayFormat, False, _ret_ok, False, False)
                            End If

                            ' Clears the selection after the edit. The branches below reselect the
                            ' item only when a key must be replayed into it.
                            Me.SelectedItem = Nothing

                            'Quick and dirty
                            If _ret_ok = False Then
                                If _plusminus_gedrueckt OrElse _plusminus_ende Then
                                    ' Deselection is suspended around SelectedItem and SetFocus,
                                    ' so ItemGotFocus does not clear the item straight away.
                                    _DetailView_MideVo_ItemGotFocus_Deselektieren = False
                                    Me.SelectedItem = item_now
                                    item_now.SetFocus()
                                    _DetailView_MideVo_ItemGotFocus_Deselektieren = True

                                    ' Plusminus gedrückt 
                                    If _plusminus_gedrueckt Then
                                        ' In SendKeys notation, {+} is a literal plus, because a
                                        ' bare + means Shift. A minus needs no braces.
                                        Funktionen.SendKeys("{+}")
                                    Else
                                        Funktionen.SendKeys("-")
                                    End If

                                    Application.DoEvents()
                                End If

                                ' Enter, wenn Feld PuNr
                                If _plusminus_gedrueckt = False AndAlso _plusminus_ende = False Then
                                    If TypeOf item_now Is ItemTextBox_MideVo AndAlso DirectCast(item_now, ItemTextBox_MideVo).ist_PNR_Feld = True Then
                                        ' Here the flag is restored only after DoEvents, so the
                                        ' Enter is processed while ItemGotFocus still leaves the
                                        ' field selected.
                                        _DetailView_MideVo_ItemGotFocus_Deselektieren = False
                                        Me.SelectedItem = item_now
                                        item_now.SetFocus()
                                        Funktionen.SendKeys("{ENTER}")
                                        Application.DoEvents()
                                        _DetailView_MideVo_ItemGotFocus_Deselektieren = True
                                    End If
                                End If

                            End If

                        Catch ex As Exception
                        End Try

                        If _Origin_Form IsNot Nothing Then
                            _Origin_Form.Visible = True
                        End If

                    Else

                        ' Stops overlapping label clicks, which the DoEvents call below could
                        ' otherwise let through.
                        If _zeige_Auswahlhilfe Then Exit Sub
                        _zeige_Auswahlhilfe = True
                        _DetailView_MideVo_ItemGotFocus_Deselektieren = False
                        Me.SelectedItem = item_now
                        item_now.SetFocus()

                        Globale_Objekte.ctrlAuswahlhilfe_LostFocus_prüfen = False

                        'Anzeige Auswahlhilfe
                        '-----------------------

                        Select Case Globale_Objekte.Tastaturbelegung.Taste_F4
                            ' The configured key must lie between F1 and F24. Keys.F1 is 112, so
                            ' subtracting 111 gives the function-key number; for example, Keys.F4
                            ' (115) is sent as {F4}. Any other key sends nothing and only breaks
                            ' into an attached debugger.
                            Case System.Windows.Forms.Keys.F1 To System.Windows.Forms.Keys.F24
                                Dim f4_key As Integer = CInt(Globale_Objekte.Tastaturbelegung.Taste_F4) - 111
                                Funktionen.SendKeys("{F" & CStr(f4_key) & "}")
                            Case Else
                                If Diagnostics.Debugger.IsAttached Then
                                    Stop
                                End If
                        End Select

                        ' The short sleep and DoEvents let the selection help handle the key
                        ' before deselection and the guard are restored.
                        Threading.Thread.Sleep(100)
                        Application.DoEvents()
                        _DetailView_MideVo_ItemGotFocus_Deselektieren = True
                        _zeige_Auswahlhilfe = False
                    End If
                End If
            End If

        Catch ex As Exception
            _zeige_Auswahlhilfe = False
        End Try
    End Sub


    '----------------------
    Public Sub New()
        '------------------
        MyBase.New()
        '------------------
        Try
            ' If no DVComboBox is found, the cast yields Nothing and the next line throws. The
            ' Catch then swallows the error, and the settings below are not applied.
            _ComboBox_DV = TryCast(Me.GetControl(GetType(DVComboBox)), DVComboBox)
            'Wir stellen von Anfang an sicher das kein Control beim EnterKey-Positionswechsel gleich einen Mausklick simuliert
            _ComboBox_DV.EnableEnterKeyDropDown = False

            'Der folgende Befehl muss VOR der Control-Einrichtung erfolgen
            ItemLink.LinkWidth = 0

            ' ItemRuntimeAutoScale and LinkWidth are reached through the type names, so they are
            ' shared settings and affect every item, not only this view's.
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
            Item.ItemRuntimeAutoScale = False
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Treats the key that Bereinige_Keycode maps to Taste_SCROLLLOCK as a request for the
    ''' on-screen keyboard on the selected text or numeric item. The key is marked handled even when
    ''' no such item is selected. The KeyDown event is raised by the base OnKeyDown, so this never
    ''' runs for keys that OnKeyDown above consumes itself.
    ''' </summary>
    Private Sub DetailView_MideVo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_SCROLLLOCK Then

            '--------------------------------------------
            Dim x_OnScreen_Tastatur_gedrueckt As Boolean
            Dim _plusminus_ende As Boolean
            Dim _plusminus_gedrueckt As Boolean
            '--------------------------------------------
            e.Handled = True

            Try
                'implementiert Bildschirmtastatur für ListControl-Items vom Typ NumericBox und TextBox
                '--------------------------------------------
                If Me.SelectedItem IsNot Nothing AndAlso (TypeOf Me.SelectedItem Is ItemTextBox_MideVo OrElse TypeOf Me.SelectedItem Is ItemNumeric_MideVo) Then

                    Dim origin_form As MideVo_Controls.NorbeTia_OverlayForm = Funktionen.Parent_Overlayform(Me.Parent)
                    If origin_form IsNot Nothing Then
                        origin_form.Visible = False
                    End If

                    ' Keeps the item so it can be refocused after the keyboard closes.
                    Dim the_Item As Item = Me.SelectedItem
                    Try
                        'Textbox befüllen (Konstruktion (Property) NICHT ANPASSEN!!!)
                        '-----------------------
                        If TypeOf Me.SelectedItem Is ItemTextBox_MideVo Then
                            If DirectCast(Me.SelectedItem, ItemTextBox_MideVo).ist_PNR_Feld = True Then
                                Me.SelectedItem.Text = CStr(Funktionen.Bildschirmtastatur_anzeigen(DirectCast(Me.SelectedItem, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, Me.SelectedItem.Text, True, 0, "{0}", True, x_OnScreen_Tastatur_gedrueckt, _plusminus_gedrueckt, _plusminus_ende))
                            Else
                                Me.SelectedItem.Text = CStr(Funktionen.Bildschirmtastatur_anzeigen(DirectCast(Me.SelectedItem, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, Me.SelectedItem.Text, False, 0, "{0}", False, x_OnScreen_Tastatur_gedrueckt, False, False))
                            End If


                        Else
                            Me.SelectedItem.Value = Funktionen.Bildschirmtastatur_anzeigen(DirectCast(Me.SelectedItem, ItemNumeric_MideVo).Beschreibung_OnScreen_Tastatur, Me.SelectedItem.Text, True, DirectCast(Me.SelectedItem, ItemNumeric_MideVo).DecimalPlaces, DirectCast(Me.SelectedItem, ItemNumeric_MideVo).DisplayFormat, False, x_OnScreen_Tastatur_gedrueckt, False, False)
                        End If

                        the_Item.SetFocus()

                        ' Unlike the click path, plus or minus is sent without reselecting the
                        ' item. The Enter then follows whenever
                        ' OnScreen_Tastatur_ENTER_nach_OK_senden is set, even after a plus or
                        ' minus.
                        If x_OnScreen_Tastatur_gedrueckt = False Then

                            If _plusminus_gedrueckt Then
                                Funktionen.SendKeys("{+}")
                            ElseIf _plusminus_ende Then
                                Funktionen.SendKeys("-")
                            End If

                            If OnScreen_Tastatur_ENTER_nach_OK_senden Then
                                Funktionen.SendKeys("{ENTER}")
                            End If


                        End If

                    Catch ex As Exception
                    End Try

                    ' Makes the overlay form visible again even when the inner block failed.
                    If origin_form IsNot Nothing Then
                        origin_form.Visible = True
                    End If

                End If


            Catch ex As Exception
            End Try

        End If

    End Sub



    ''' <summary>
    ''' Closes the dropdown of a combobox that loses focus, taking the item from the event arguments
    ''' rather than from SelectedItem.
    ''' </summary>
    Private Sub DetailView_MideVo_ItemLostFocus(sender As Object, e As ItemEventArgs) Handles Me.ItemLostFocus
        '--------------------------------------------
        'Befehle für Lost_Focus ohne Original-OnScreen-Tastatur-Behandlung
        '--------------------------------------------
        If TypeOf e.item Is ItemCombobox_MideVo Then
            '--------------------------------------------
            'GEO_mobile hat von sich aus gemerkt, dass das Combobox-Control (auch COMBO genannt) kein Control zum Editieren ist
            'Damit sich die ComboBox beim Editieren nicht öffnet, ist diese Anweisung (DroppedDown auf False setzen), hier leider notwendig
            '--------------------------------------------
            DirectCast(e.item, ItemCombobox_MideVo).DroppedDown = False
        End If

    End Sub

End Class
