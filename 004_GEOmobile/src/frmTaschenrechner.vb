''' <summary>
''' A calculator form in which the text of displayLabel is the state that every handler reads and
''' writes. Digit, decimal and sign keys build a number as text, and an operator key parses it into
''' Num1 and stores the operator's caption. Equals parses the display into Num2 (or into Num1 after
''' a result), applies the stored operation and copies the result back into Num1. EraseNext,
''' doOperation and OperatorPressed decide whether the next digit replaces the display, whether an
''' operator first evaluates the pending one, and whether equals repeats. Keyboard keys are routed
''' to the same button handlers, and Memory keeps a separate running value.
''' </summary>
Public Class frmTaschenrechner

#Region "Member"

    ''' <summary>
    ''' Left operand, and also where equalsButton_Click leaves each result so that a following
    ''' operator or equals continues from it.
    ''' </summary>
    Private Num1 As Decimal
    ''' <summary>
    ''' Right operand, kept after equals so that pressing equals again reapplies it.
    ''' </summary>
    Private Num2 As Decimal
    Private Memory As Decimal

    ''' <summary>
    ''' Caption of the last operator button, matched against the Case labels in equalsButton_Click.
    ''' </summary>
    Private Operation As String
    ''' <summary>
    ''' When True, the next digit or decimal key starts a new number instead of appending to the
    ''' shown result or operand.
    ''' </summary>
    Private EraseNext As Boolean
    ''' <summary>
    ''' True while equals should read the display as Num2; False after equals, so a repeated equals
    ''' reads it into Num1 instead.
    ''' </summary>
    Private doOperation As Boolean = True
    ' True from an operator key until a number is entered; another operator then only replaces it.
    Private OperatorPressed As Boolean

#End Region

#Region "Properties"

    Private ReadOnly Property IsDecimal() As Boolean
        Get
            ' Only the comma is checked, because decimalButton_Click and the key handler always
            ' insert ",".
            Return displayLabel.Text.Contains(",")
        End Get
    End Property

#End Region

#Region "Form Events"

    Private Sub frmTaschenrechner_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Lets the form's KeyDown and KeyPress handlers see keys even while a button has focus.
        Me.KeyPreview = True

        Skalieren(Me, 0, 0)

        'On-Screen-Tastatur und Hardware-Tasten anschalten
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

    End Sub

#End Region

#Region "Button Events"

    ''' <summary>
    ''' Appends the pressed digit's caption. Display "0" plus 7 gives "7"; after an operator, with
    ''' EraseNext set, 4 gives "4" rather than "74".
    ''' </summary>
    Private Sub any_numberButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles eightButton.Click, fiveButton.Click, fourButton.Click, nineButton.Click, oneButton.Click, _
     sevenButton.Click, sixButton.Click, threeButton.Click, twoButton.Click, zeroButton.Click

        Dim Button As Resco.Controls.OutlookControls.ImageButton = TryCast(sender, Resco.Controls.OutlookControls.ImageButton)

        If displayLabel.Text = "0" Or EraseNext = True Then
            displayLabel.Text = String.Empty
            EraseNext = False
        End If
        ' Clearing this makes the next operator key evaluate the pending operation again.
        OperatorPressed = False
        displayLabel.Text &= Button.Text

    End Sub

    ''' <summary>
    ''' Resets only the display, so the pending Num1 and Operation survive: 2 + 5 CE 3 = gives 5.
    ''' </summary>
    Private Sub clearentryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles clearentryButton.Click

        displayLabel.Text = "0"
        EraseNext = False
        OperatorPressed = False

    End Sub

    Private Sub clearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearButton.Click

        Num1 = 0
        Num2 = 0

        ' Reuses the clear-entry handler for the display and flags; Operation and doOperation keep
        ' their values.
        clearentryButton_Click(Nothing, Nothing)

    End Sub

    Private Sub backspaceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles backspaceButton.Click

        Dim str As String

        ' Parsing only tests whether the display is a valid number; if it is not, the display is
        ' reset to "0" before editing.
        Try
            Dim dec As Decimal = CDec(displayLabel.Text)
        Catch ex As Exception
            displayLabel.Text = "0"
        End Try

        str = displayLabel.Text

        ' A zero value is left alone, so "0" is never shortened to an empty string.
        If CDec(str) <> 0 Then

            displayLabel.Text = str.Remove(str.Length - 1, 1)

        End If

        str = displayLabel.Text

        ' Removing the last digit of "-5" leaves "-", so both this and an empty text fall back to
        ' "0".
        If str.Length = 0 OrElse str = "-" Then

            displayLabel.Text = "0"

        End If
        OperatorPressed = False

    End Sub

    Private Sub operationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles exponentButton.Click, plusButton.Click, minusButton.Click, multiplicationButton.Click, divisionButton.Click

        ' A pending operation is evaluated before the new one is stored, so 2 + 3 * gives 5 before
        ' the multiply. After = it is false, so an operator pressed right after a result does not
        ' run the old operation again; nor does one pressed right after an operator (2 + * 3 = 6).
        If Operation <> String.Empty And doOperation = True And Not OperatorPressed Then

            equalsButton_Click(Nothing, Nothing)

        End If

        ' The button caption becomes the operation, so captions must equal the Case labels used in
        ' equalsButton_Click.
        Dim Button As Resco.Controls.OutlookControls.ImageButton = TryCast(sender, Resco.Controls.OutlookControls.ImageButton)

        Operation = Button.Text

        Try
            ' The first operand is read from the display, which may be a fresh entry or the
            ' previous result.
            Num1 = CDec(displayLabel.Text)
        Catch ex As Exception

            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Berechnung (Taschenrechner)", False)

            Num1 = 0
            displayLabel.Text = "0"
        End Try

        ' The next digit then starts the second operand instead of extending the first.
        EraseNext = True

        ' Re-arms equals so that it reads the next entry as Num2.
        doOperation = True
        OperatorPressed = True

    End Sub

    Private Sub equalsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles equalsButton.Click

        Try
            ' 2 + 3 =: doOperation is True, so Num2 = 3 and the result is 5. Pressing = again:
            ' Num1 = 5, Num2 stays 3, giving 8.
            If doOperation Then Num2 = CDec(displayLabel.Text) Else Num1 = CDec(displayLabel.Text)

            ' With an empty or unmatched Operation nothing is computed; the display is only parsed
            ' into Num1 below.
            Select Case Operation

                Case "+"
                    displayLabel.Text = (Num1 + Num2).ToString

                Case "-"
                    displayLabel.Text = (Num1 - Num2).ToString

                Case "/"
                    ' Decimal division by zero throws DivideByZeroException, which the Catch turns
                    ' into a logged error and "0".
                    displayLabel.Text = (Num1 / Num2).ToString

                Case "*"
                    displayLabel.Text = (Num1 * Num2).ToString

                Case "^"
                    ' The power is computed as a Double and then converted; a result too large for
                    ' Decimal throws and is caught below.
                    displayLabel.Text = CDec(Num1 ^ Num2).ToString

                Case "sqrt"
                    rootButton_Click(Nothing, Nothing)

                Case "1/x"
                    reciprocalButton_Click(Nothing, Nothing)

                Case "+/-"
                    signButton_Click(Nothing, Nothing)

            End Select

        Catch ex As Exception

            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Berechnung (Taschenrechner)", False)

            displayLabel.Text = "0"
        End Try

        ' Stores the shown result as the left operand for a following operator or a repeated
        ' equals.
        Num1 = CDec(displayLabel.Text)

        EraseNext = True

        doOperation = False

    End Sub

    ''' <summary>
    ''' Toggles a leading minus on the text itself; a zero value is not changed, so "-0" never
    ''' appears.
    ''' </summary>
    Private Sub signButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles signButton.Click

        Dim str As String = displayLabel.Text

        If CDec(str) <> 0 Then

            If str.StartsWith("-") Then

                displayLabel.Text = str.Remove(0, 1)

            Else

                displayLabel.Text = "-" & str

            End If

        End If
        OperatorPressed = False

    End Sub

    Private Sub decimalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles decimalButton.Click

        ' After an operator or result, a decimal key starts a new entry "0," instead of appending
        ' to the old value.
        If EraseNext Then
            displayLabel.Text = "0"
            EraseNext = False
        End If

        If Not IsDecimal Then displayLabel.Text &= ","
        OperatorPressed = False

    End Sub

    Private Sub rootButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rootButton.Click

        ' Overwrites Num2, the operand that a repeated equals reuses.
        Num2 = CDec(displayLabel.Text)

        ' Zero and negative values leave the display unchanged; the root is computed as a Double.
        If Num2 > 0 Then
            displayLabel.Text = Math.Sqrt(CDbl(Num2)).ToString
        End If
        EraseNext = True
        OperatorPressed = False

    End Sub

    Private Sub reciprocalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles reciprocalButton.Click

        Num2 = CDec(displayLabel.Text)

        ' A zero value leaves the display unchanged, so no division by zero is attempted.
        If Num2 <> 0 Then
            displayLabel.Text = (1 / Num2).ToString
        End If
        EraseNext = True
        OperatorPressed = False

    End Sub

    Private Sub memorystoreButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memorystoreButton.Click

        Memory = CDec(displayLabel.Text)

        ' The "M" marker is set only for a nonzero value; storing 0 still sets Memory to 0 without
        ' changing the label.
        If Memory <> 0 Then

            MemoryLabel.Text = "M"

        End If

    End Sub

    Private Sub memoryrecallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memoryrecallButton.Click

        displayLabel.Text = Memory.ToString
        ' Typing after a recall starts a new number instead of appending to the recalled value.
        EraseNext = True
        OperatorPressed = False

    End Sub

    Private Sub memoryclearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memoryclearButton.Click

        MemoryLabel.Text = String.Empty
        Memory = 0

    End Sub

    Private Sub memoryaddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memoryaddButton.Click

        If CDec(displayLabel.Text) <> 0 Then

            Memory += CDec(displayLabel.Text)

            MemoryLabel.Text = "M"

            ' Clearing Operation means the next operator key skips evaluating a pending operation.
            Operation = String.Empty

        End If

    End Sub

#End Region

#Region "KeyBoard Events"

    ''' <summary>
    ''' Top-row and numeric-pad digits, the operator keys, Enter and Backspace are each passed to
    ''' PerformClick with the matching button, so keyboard input runs through the same handlers;
    ''' Escape closes the form.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown
        Select Case e.KeyCode

            Case Keys.Escape

                e.Handled = True

                Me.Close()

            Case Keys.NumPad0, Keys.D0

                PerformClick(zeroButton)

                e.Handled = True

            Case Keys.NumPad1, Keys.D1

                PerformClick(oneButton)

                e.Handled = True

            Case Keys.NumPad2, Keys.D2

                PerformClick(twoButton)

                e.Handled = True

            Case Keys.NumPad3, Keys.D3

                PerformClick(threeButton)

                e.Handled = True

            Case Keys.NumPad4, Keys.D4

                PerformClick(fourButton)

                e.Handled = True

            Case Keys.NumPad5, Keys.D5

                PerformClick(fiveButton)

                e.Handled = True

            Case Keys.NumPad6, Keys.D6

                PerformClick(sixButton)

                e.Handled = True

            Case Keys.NumPad7, Keys.D7

                PerformClick(sevenButton)

                e.Handled = True

            Case Keys.NumPad8, Keys.D8

                PerformClick(eightButton)

                e.Handled = True

            Case Keys.NumPad9, Keys.D9

                PerformClick(nineButton)

                e.Handled = True

            Case Keys.Add

                PerformClick(plusButton)

                e.Handled = True

            Case Keys.Subtract

                PerformClick(minusButton)

                e.Handled = True

            Case Keys.Multiply

                PerformClick(multiplicationButton)

                e.Handled = True

            Case Keys.Divide

                PerformClick(divisionButton)

                e.Handled = True

            Case Keys.Enter

                PerformClick(equalsButton)

                e.Handled = True

            Case Keys.Back

                PerformClick(backspaceButton)

                e.Handled = True
        End Select
    End Sub

    Private Sub MainForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Both "." and "," go to the decimal key, which always inserts ",".
        If e.KeyChar = "." OrElse e.KeyChar = "," Then

            PerformClick(decimalButton)

            e.Handled = True

        End If

    End Sub

#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' On a portrait screen the display grows by 15 and the buttons are narrowed, moved down by
        ' 38 and shifted into new columns.
        If ist_Hochformat_Bildschirm() Then

            displayLabel.LabelHeight += 15
            displayLabel.Height += 15

            For Each obj As Windows.Forms.Control In Me.Controls

                If TypeOf obj Is MideVo_Controls.ImageButton_MideVo Then

                    ' The top-row button captioned "x" is deliberately left where it is.
                    If obj.Top = 0 AndAlso obj.Text = "x" Then

                    Else
                        obj.Width = 34
                        obj.Top += 38

                        If obj Is zeroButton Then
                            ' The zero button spans two narrow columns.
                            obj.Width = 72
                        End If

                        ' Maps each original column position to its portrait position, e.g. Left
                        ' 75 becomes 46; any other Left value is kept.
                        Select Case obj.Left
                            Case 10
                                obj.Left = 2
                            Case 75
                                obj.Left = 46
                            Case 120
                                obj.Left = 84
                            Case 165
                                obj.Left = 122
                            Case 228
                                obj.Left = 166
                            Case 271
                                obj.Left = 204
                        End Select

                    End If

                End If
            Next

        End If

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
