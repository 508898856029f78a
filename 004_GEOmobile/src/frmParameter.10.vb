Partial Public Class frmParameter

    ''' <summary>
    ''' Preselects the Disto type saved as default on this device; without one the first entry
    ''' stays.
    ''' </summary>
    Private Sub Disto_Einstellungen_mit_Standardeinstellungen_vorbelegen()
        Dim sTemp As String = RegRead_MIDEVO("Disto_Einstellungen_Default", "Distotyp", CStr(cmbDistotyp.Items(0)))
        Combobox_FindeWert(cmbDistotyp, sTemp)
    End Sub

End Class
