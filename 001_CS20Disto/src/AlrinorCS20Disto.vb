''' <summary>
''' Wraps the native library CS20DistoProc.dll in shared methods that switch the laser, take a
''' measurement (slope distance and inclination) and read the EDM and pole-hand offsets. Each public
''' method passes its arguments to a matching P/Invoke declaration in the nested UnsafeNativeMethods
''' class and returns the native Int32 unchanged. The native code writes its results into the
''' caller's variables through the ByRef Double parameters. The class holds no state and does not
''' enforce any order of calls.
''' </summary>
Public Class AlrinorCS20Disto

    ''' <summary>
    ''' Status codes with OK as zero. Nothing in this class converts the wrappers' Int32 results
    ''' into these values, so callers must compare or cast them themselves.
    ''' </summary>
    Public Enum eFehlercode
        OK = 0
        Error_Undefined = -1
        Error_Invalid = 203
        Error_COMM_Fail = 220
        Error_TEMP_High = 252
        Error_TEMP_Low = 253
        Error_SIGNAL_Low = 255
        Error_SIGNAL_High = 256
        Error_BGND_Light = 257
        Error_PHASE_Mismatch = 260
        Error_Oscillator = 270
        Error_Laser = 284
        Error_APD_Break = 286
        Error_APD_Adjust = 288
        Error_FLASH_Config = 289
        Error_SIGNAL_Ref = 290
        Error_Unknown = 999
    End Enum

    ''' <summary>
    ''' The declarations are Friend, so code outside the assembly can reach the native entry points
    ''' only through the public wrappers below.
    ''' </summary>
    Public Class UnsafeNativeMethods
        ''' <summary>
        ''' By default a Boolean is marshalled as a four-byte Win32 BOOL.
        ''' </summary>
        <Runtime.InteropServices.DllImport("CS20DistoProc.dll", EntryPoint:="CS20Disto_switchLaser")> _
        Friend Shared Function CS20Disto_switchLaser(ByVal bOn As Boolean) As Int32
        End Function

        <Runtime.InteropServices.DllImport("CS20DistoProc.dll", EntryPoint:="CS20Disto_doMeasure")> _
        Friend Shared Function CS20Disto_doMeasure(ByRef dSlopeDistance As Double, ByRef dInclination As Double) As Int32
        End Function

        <Runtime.InteropServices.DllImport("CS20DistoProc.dll", EntryPoint:="CS20Disto_getDistoEDMOffsets")> _
        Friend Shared Function CS20Disto_getDistoEDMOffsets(ByRef dFromFront As Double, ByRef dFromBack As Double, ByRef dFromPole As Double) As Int32
        End Function

        <Runtime.InteropServices.DllImport("CS20DistoProc.dll", EntryPoint:="CS20Disto_getDistoPoleHandOffsets")> _
        Friend Shared Function CS20Disto_getDistoPoleHandOffsets(ByRef dLeftHandOffset As Double, ByRef dRightHandOffset As Double) As Int32
        End Function

    End Class

    Public Shared Function SwitchLaser(ByVal bOn As Boolean) As Int32
        Return UnsafeNativeMethods.CS20Disto_switchLaser(bOn)
    End Function

    ''' <summary>
    ''' Both Doubles are outputs written by the native call. The status is not checked here, so
    ''' callers should test it before they use the values.
    ''' </summary>
    Public Shared Function DoMeasure(ByRef dSlopeDistance As Double, ByRef dInclination As Double) As Int32
        Return UnsafeNativeMethods.CS20Disto_doMeasure(dSlopeDistance, dInclination)
    End Function

    Public Shared Function getDistoEDMOffsets(ByRef dFromFront As Double, ByRef dFromBack As Double, ByRef dFromPole As Double) As Int32
        Return UnsafeNativeMethods.CS20Disto_getDistoEDMOffsets(dFromFront, dFromBack, dFromPole)
    End Function

    Public Shared Function getDistoPoleHandOffsets(ByRef dLeftHandOffset As Double, ByRef dRightHandOffset As Double) As Int32
        Return UnsafeNativeMethods.CS20Disto_getDistoPoleHandOffsets(dLeftHandOffset, dRightHandOffset)
    End Function

End Class
