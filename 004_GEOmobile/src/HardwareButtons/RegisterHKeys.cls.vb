' Claims hardware buttons for one window by registering Windows CE hotkeys, with the set of keys
' chosen by the device type that Platforminfo reports. RegisterRecordKey is the only entry point.
' For each button it first calls UnregisterFunc1 to release any existing registration of the
' modifier and key pair, then calls RegisterHotKey with the window handle, an id, the modifiers
' and the key. The window later receives that id with each hotkey press, so the branches map
' different physical keys on different devices onto a shared set of ids. Only the branch matching
' the current device runs, and the result of neither native call is checked.
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports NorbeTia.Platforminfo

Namespace HardwareButtons
''' <summary>
''' Has only shared members and keeps no state, so each call repeats the full release-then-register
''' sequence.
''' </summary>
Public NotInheritable Class RegisterHKeys
    ''' <summary>
    ''' P/Invoke declarations into coredll.dll, the Windows CE core library. They are Friend, so
    ''' only this assembly calls them directly.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        ''' <summary>
        ''' SetLastError lets a caller read the native error code through Marshal.GetLastWin32Error
        ''' after a False result. The id passed here is delivered as the wParam of the WM_HOTKEY
        ''' message posted to hWnd.
        ''' </summary>
        <DllImport("coredll.dll", SetLastError:=True)> _
        Friend Shared Function RegisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer, ByVal Modifiers As KeyModifiers, ByVal key As Integer) As Boolean
        End Function
        ''' <summary>
        ''' Releases an existing registration of the given modifier and key pair so that the
        ''' following RegisterHotKey for the same pair can take it. SetLastError is not set, so no
        ''' error code is kept for this call.
        ''' </summary>
        <DllImport("coredll.dll")> _
        Friend Shared Function UnregisterFunc1(ByVal modifiers As KeyModifiers, ByVal keyID As Integer) As Boolean
        End Function
    End Class

    ''' <summary>
    ''' hWnd must be a live window handle because the hotkeys are bound to that window. A failed
    ''' registration is not reported to the caller.
    ''' </summary>
    Public Shared Sub RegisterRecordKey(ByVal hWnd As IntPtr)
        ' A device type that matches none of the ElseIf tests falls through to the Else branch,
        ' which registers the application keys with the Windows modifier.
        If Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Symbol_MC_70__MC_75__MC_75A_ Then
            ' Every pair below follows this pattern: release the key, then register it under the
            ' id the window will see. For these first five keys the id equals the key value, so a
            ' handler can compare the id directly against HardwareKeys.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey3), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey4), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey5), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey6))
            ' From the sixth key on, plain numbers are passed as ids instead of the key value, so
            ' ApplicationKey6 reaches the window as id 293 and not as its own value.
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(293), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey6))
            ' The right Shift and right Control keys are also claimed with the Windows modifier
            ' and arrive as ids 295 and 296. Id 294 is not used in this branch.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(System.Windows.Forms.Keys.RShiftKey))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(295), KeyModifiers.Windows, Convert.ToInt32(System.Windows.Forms.Keys.RShiftKey))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(System.Windows.Forms.Keys.RControlKey))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(296), KeyModifiers.Windows, Convert.ToInt32(System.Windows.Forms.Keys.RControlKey))

            'F1:193
            'F2:194
            'F3:195
            'F4: 196
            'F5: 197

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Dolphin Then

            ' On this device only ApplicationKey1 keeps the Windows modifier and uses its own
            ' value as id. The next four registrations claim plain F1 to F4 with no modifier.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            ' Worked mapping: F1 arrives as id ApplicationKey2, F2 as ApplicationKey3, F3 as
            ' ApplicationKey4 and F4 as ApplicationKey5, so the handler sees the same ids as on
            ' devices that have those application keys. Keys values pass where Integer is expected
            ' through the enum's widening conversion.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey3), KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F3)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey4), KeyModifiers.None, System.Windows.Forms.Keys.F3)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F4)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey5), KeyModifiers.None, System.Windows.Forms.Keys.F4)

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Symbol_MC_9000 Then

            ' Here the ids are shifted: F3 and F4 take ids ApplicationKey1 and ApplicationKey2, so
            ' the physical application keys registered below must use later ids to avoid a clash.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F3)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.None, System.Windows.Forms.Keys.F3)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F4)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.None, System.Windows.Forms.Keys.F4)
            ' Windows+F6 is claimed under id 297.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, System.Windows.Forms.Keys.F6)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(297), KeyModifiers.Windows, System.Windows.Forms.Keys.F6)
            ' Example of the shift: Windows+ApplicationKey1 arrives as id ApplicationKey3,
            ' ApplicationKey2 as ApplicationKey4 and ApplicationKey3 as ApplicationKey5.
            ' ApplicationKey4 and ApplicationKey5 then take the numeric ids 293 and 294.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey3), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey4), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey5), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(293), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(294), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            ' Plain F1 and F2 close this branch with ids 295 and 296, which gives this device ten
            ' registrations, each under a distinct id.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(295), KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(296), KeyModifiers.None, System.Windows.Forms.Keys.F2)

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Intermec_CK_32 Then

            ' Only F1 and F2 are claimed, with no modifier, as ids ApplicationKey1 and
            ' ApplicationKey2. Every other key keeps its normal behaviour.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.None, System.Windows.Forms.Keys.F2)

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Intermec_CK_3 Then

            ' Five keys without the Windows modifier map in order to ids ApplicationKey1 through
            ' ApplicationKey5: F1, F2, Multiply, Shift+D3 and F3.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.None, System.Windows.Forms.Keys.F1)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.None, System.Windows.Forms.Keys.F2)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.Multiply)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey3), KeyModifiers.None, System.Windows.Forms.Keys.Multiply)
            ' Shift is part of the pair, so plain D3 is not claimed. Only Shift together with D3
            ' produces id ApplicationKey4.
            NativeMethods.UnregisterFunc1(KeyModifiers.Shift, System.Windows.Forms.Keys.D3)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey4), KeyModifiers.Shift, System.Windows.Forms.Keys.D3)
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F3)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey5), KeyModifiers.None, System.Windows.Forms.Keys.F3)

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.Datalogic_Memor_1 Then

            ' A single key, F17 with no modifier, is claimed and arrives as id ApplicationKey1.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.F17)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.None, System.Windows.Forms.Keys.F17)

        ElseIf Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.BoulderNT_Juniper_MESA_Tactical_extended Then

            ' Only the Add key with no modifier is claimed, under id ApplicationKey1.
            NativeMethods.UnregisterFunc1(KeyModifiers.None, System.Windows.Forms.Keys.Add)
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.None, System.Windows.Forms.Keys.Add)

        Else
            ' Default key set: ApplicationKey1 to ApplicationKey5 with the Windows modifier, each
            ' registered under its own value as id.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey1), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey2), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey3), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey4), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(HardwareKeys.ApplicationKey5), KeyModifiers.Windows, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            ' The same five keys are registered again with Windows plus Shift. That is a different
            ' pair, so both registrations exist side by side, and ids 293 to 297 tell the shifted
            ' presses apart; for example, Windows+Shift+ApplicationKey3 arrives as 295.
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(293), KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey1))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(294), KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey2))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(295), KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey3))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(296), KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey4))
            NativeMethods.UnregisterFunc1(KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey5))
            NativeMethods.RegisterHotKey(hWnd, Convert.ToInt32(297), KeyModifiers.Windows Or KeyModifiers.Shift, Convert.ToInt32(HardwareKeys.ApplicationKey5))
        End If
    End Sub
End Class
End Namespace
