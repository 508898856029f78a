Partial Public Class frmParameter

    ''' <summary>
    ''' Preselects the Disto type saved as default on this device; without one the first entry
    ''' stays.
    ''' </summary>
    Private Sub Disto_Einstellungen_mit_Standardeinstellungen_vorbelegen()
        Dim sTemp As String = RegRead_MIDEVO("Disto_Einstellungen_Default", "Distotyp", CStr(cmbDistotyp.Items(0)))
        Combobox_FindeWert(cmbDistotyp, sTemp)
    End Sub

    ''' <summary>
    ''' Saves the chosen Disto type as this device's default (read back by the sub above).
    ''' </summary>
    Private Sub cmdDisto_als_Standard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdDisto_als_Standard.Clicked
        RegWrite_MIDEVO("Disto_Einstellungen_Default", "Distotyp", cmbDistotyp.SelectedItem)
        Messagebox_mit_Standardbuttons_anzeigen("Standardwerte für die Disto-Einstellungen gespeichert!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.None, CType(-1, Windows.Forms.MessageBoxDefaultButton))
        DetailView1.SelectedItem = cmdDisto_als_Standard
        DetailView1.Focus()
    End Sub

    ''' <summary>
    ''' Chooses the Disto's Bluetooth device (stored in the connection settings).
    ''' </summary>
    Private Sub cmdDisto_Bluetooth_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdDisto_Bluetooth.Clicked
        DistoBasis.Bluetooth_Geräte_Auswahldialog()
        DetailView1.SelectedItem = cmdDisto_Bluetooth
        DetailView1.Focus()
    End Sub

End Class
