' Event handlers for a tachymeter menu control. Choosing a prism shows that prism's addition
' constant and ID. The two measurement buttons call Tachymetertreiber.Messen and display the
' result. Releasing the speed slider stores its value. Controls are disabled during a measurement
' and re-enabled once it ends.
Imports NorbeTia.Tachymeter
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Platforminfo.Funktionen
Imports NorbeTia.Platforminfo.Konstanten

Partial Public Class ctrlTelemetrieTachymeterMenü_SOKKIA
    Inherits System.Windows.Forms.UserControl


    Private Sub cmbPrisma_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPrisma.Changed
        ' The labels are cleared when nothing is selected or no prisms are set; otherwise
        ' SelectedIndex indexes _Prismen directly, so the combo order must match the list order.
        If cmbPrisma.SelectedIndex >= 0 AndAlso Not _Prismen Is Nothing Then
            If _Prismen.Count > 0 Then
                ItemPrismaADD.Text = "Additionskonstante: " & _Prismen(cmbPrisma.SelectedIndex).Additionskonstante & "m"

                'Kontrolle, ob die ausgewählte Prisma einen eindeutigen Namen hat, falls ja den ID ebenfalls anzeigen
                Dim ID As String = String.Empty
                ' A null or empty ID clears the ID label rather than showing the prefix alone.
                If Not String.IsNullOrEmpty(_Prismen(cmbPrisma.SelectedIndex).ID) Then ID = _Prismen(cmbPrisma.SelectedIndex).ID
                If ID <> String.Empty Then
                    ItemPrismaID.Text = "ID: " & ID
                Else
                    ItemPrismaID.Text = ""
                End If
            Else
                ItemPrismaADD.Text = ""
                ItemPrismaID.Text = ""
            End If
        Else
            ItemPrismaADD.Text = ""
            ItemPrismaID.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both buttons, and sender picks the measuring mode.
    ''' </summary>
    Private Sub cmdMessung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMessung_I.Click, cmdMessung_R.Click
        Ctrl_Enabled(False, "Messung wird ausgeführt...")
        Dim Status As Boolean
        Dim HorzDir As Double
        Dim HorzDist As Double
        Dim VertDist As Double
        Try
            ' Only cmdMessung_I saves the current settings first and measures with messen_BS_RS;
            ' the other button uses messen_RS alone.
            If sender Is cmdMessung_I Then
                Speichere_aktuelle_Einstellungen()
                Status = Tachymetertreiber.Messen(Parameter.Messmodus.messen_BS_RS, HorzDir, HorzDist, VertDist)
            Else
                Status = Tachymetertreiber.Messen(Parameter.Messmodus.messen_RS, HorzDir, HorzDist, VertDist)
            End If
        Catch ex As Exception
            ' Any exception counts as a failed measurement: Status becomes False, so no result box
            ' follows the error dialog.
            If Debugger.IsAttached Then Debugger.Break()
            Status = False
            Fehlerdialog(ex, "Messung nicht erfolgreich!")
        End Try

        ' Runs after both success and a caught failure, so the status is refreshed and the
        ' controls come back.
        Aktualisiere_Status()
        Ctrl_Enabled(True, "Bereit")

        If Status = True Then
            ' The three out values from Messen are shown as distance, direction and zenith, in
            ' that order.
            Messagebox_mit_Standardbuttons_anzeigen("Strecke: " & fns(HorzDist) & Environment.NewLine & Environment.NewLine & _
                                                    "Richtung: " & fnr(HorzDir) & Environment.NewLine & Environment.NewLine & _
                                                    "Zenit: " & fnr(VertDist), _
                                                    MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, _
                                                    CType(-1, MessageBoxDefaultButton))
        End If


    End Sub

    Private Sub HScrollBar_Joystick_Geschwindigkeit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles HScrollBar_Joystick_Geschwindigkeit.MouseUp
        ' The value is written only on MouseUp, so it is saved once per release, both through
        ' RegWrite_MIDEVO and as text in the special setting.
        RegWrite_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit_SOKKIA", HScrollBar_Joystick_Geschwindigkeit.Value)
        Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_SOKKIA) = CStr(HScrollBar_Joystick_Geschwindigkeit.Value)

        If HzSpeed <> 0 Or VSpeed <> 0 Then
            HzSpeed = HzSpeed
        End If


    End Sub

End Class
