' Changes the ScanCode values of several keyboard PressRelease entries in the current user's
' registry hive and later puts them back. The adjust method saves each old value in a shared array
' before writing its replacement, and the reset method reads that array. Adjust must therefore run
' before reset in the same process for the originals to come back.
Imports NorbeTia.Zentrale
Public Class Juniper_MESA


    ''' <summary>
    ''' Seven slots indexed by entry number; slots 1 and 5 are never filled. On reset, Nothing and
    ''' an empty string both count as no saved value, because VB compares Nothing as equal to
    ''' String.Empty.
    ''' </summary>
    Private Shared _Scancodes_Original() As String = New String(6) {}
    Public Shared Sub Hardwarekeys_in_Registrierung_anpassen()

        ' A missing value reads back as String.Empty. If this method runs twice, it saves the
        ' already-changed values, and a later reset restores those.
        _Scancodes_Original(0) = Funktionen.RegRead_CurrentUser("ControlPanel\Keybd\PressRelease\0", "ScanCode", String.Empty)
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\0", "ScanCode", 164)

        _Scancodes_Original(2) = Funktionen.RegRead_CurrentUser("ControlPanel\Keybd\PressRelease\2", "ScanCode", String.Empty)
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\2", "ScanCode", 0)
        _Scancodes_Original(3) = Funktionen.RegRead_CurrentUser("ControlPanel\Keybd\PressRelease\3", "ScanCode", String.Empty)
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\3", "ScanCode", 0)
        _Scancodes_Original(4) = Funktionen.RegRead_CurrentUser("ControlPanel\Keybd\PressRelease\4", "ScanCode", String.Empty)
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\4", "ScanCode", 161)
        _Scancodes_Original(6) = Funktionen.RegRead_CurrentUser("ControlPanel\Keybd\PressRelease\6", "ScanCode", String.Empty)
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\6", "ScanCode", 163)
    End Sub
    Public Shared Sub Hardwarekeys_in_Registrierung_zurücksetzen()
        ' When nothing was saved, entries 0, 2 and 3 fall back to fixed values; for example, an
        ' empty slot 0 writes "161". Entries 4 and 6 instead have their ScanCode value deleted.
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\0", "ScanCode", If(_Scancodes_Original(0) = String.Empty, "161", _Scancodes_Original(0)))
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\2", "ScanCode", If(_Scancodes_Original(2) = String.Empty, "163", _Scancodes_Original(2)))
        Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\3", "ScanCode", If(_Scancodes_Original(3) = String.Empty, "164", _Scancodes_Original(3)))
        If _Scancodes_Original(4) = String.Empty Then
            Funktionen.RegDelete_CurrentUser("ControlPanel\Keybd\PressRelease\4", "ScanCode")
        Else
            Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\4", "ScanCode", _Scancodes_Original(4))
        End If
        If _Scancodes_Original(6) = String.Empty Then
            Funktionen.RegDelete_CurrentUser("ControlPanel\Keybd\PressRelease\6", "ScanCode")
        Else
            Funktionen.RegWrite_CurrentUser("ControlPanel\Keybd\PressRelease\6", "ScanCode", _Scancodes_Original(6))
        End If
    End Sub

End Class
