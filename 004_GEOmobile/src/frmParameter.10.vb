Partial Public Class frmParameter

    ''' <summary>
    ''' Preselects the Disto type saved as default on this device; without one the first entry
    ''' stays.
    ''' </summary>
    Private Sub Disto_Einstellungen_mit_Standardeinstellungen_vorbelegen()
        Combobox_FindeWert(cmbDistotyp, RegRead_MIDEVO("Disto_Einstellungen_Default", "Distotyp", CStr(cmbDistotyp.Items(0))))
    End Sub

    ''' <summary>
    ''' Only a Disto with a driver has a Bluetooth device to choose.
    ''' </summary>
    Private Sub cmbDistotyp_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbDistotyp.Changed
        cmdDisto_Bluetooth.Enabled = DistoBasis.getDistotreiber(CStr(cmbDistotyp.SelectedItem)) IsNot Nothing
    End Sub

    Private Sub cmdDisto_Bluetooth_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdDisto_Bluetooth.Clicked
        DistoBasis.Bluetooth_Geräte_Auswahldialog()
        DetailView1.SelectedItem = cmdDisto_Bluetooth
        DetailView1.Focus()
    End Sub

    ''' <summary>
    ''' Saves the Disto type as this device's default, read back by Disto_Einstellungen_mit_Standardeinstellungen_vorbelegen.
    ''' </summary>
    Private Sub cmdDisto_als_Standard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdDisto_als_Standard.Clicked
        RegWrite_MIDEVO("Disto_Einstellungen_Default", "Distotyp", cmbDistotyp.SelectedItem)
        Messagebox_mit_Standardbuttons_anzeigen("Standardwerte für die Disto-Einstellungen gespeichert!")
        DetailView1.SelectedItem = cmdDisto_als_Standard
        DetailView1.Focus()
    End Sub

    ''' <summary>
    ''' Makes the shown LST, with its values, the project's standard LST (Parameter.LST).
    ''' </summary>
    Private Sub cmdLSTalsStandard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLSTalsStandard.Clicked
        Aktualisiere_Projekt_Lagestatus()
        Globale_Objekte.Parameter.Lagestati = _Lagestaten_Projekt
        Globale_Objekte.Parameter.Lagestati_Speichern()
        Globale_Objekte.Parameter.LST = cmbLST.SelectedItem.ToString
        Messagebox_mit_Standardbuttons_anzeigen("'" & Globale_Objekte.Parameter.LST & "' als Standard-LST des Projekts gespeichert!")
        DetailView1.SelectedItem = cmdLSTalsStandard
        DetailView1.Focus()
    End Sub

    ''' <summary>
    ''' Makes the shown HST, with its undulation table, the project's standard HST (Parameter.HST).
    ''' </summary>
    Private Sub cmdHSTalsStandard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdHSTalsStandard.Clicked
        Aktualisiere_Projekt_Höhenstatus()
        Globale_Objekte.Parameter.Höhenstati = _Höhenstaten_Projekt
        Globale_Objekte.Parameter.Höhenstati_Speichern()
        Globale_Objekte.Parameter.HST = cmbHST.SelectedItem.ToString
        Messagebox_mit_Standardbuttons_anzeigen("'" & Globale_Objekte.Parameter.HST & "' als Standard-HST des Projekts gespeichert!")
        DetailView1.SelectedItem = cmdHSTalsStandard
        DetailView1.Focus()
    End Sub

End Class
