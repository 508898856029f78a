' Identifies the handheld device the program runs on. It queries the Windows CE system parameter
' strings for OEM info, platform name and manufacturer, then matches them against fixed text
' patterns to pick a value of the device-type enum. The shared fields cache the three strings and
' the detected type. Each public property calls Init lazily on first read, and Init fills all four
' at once through GetOEM_and_Platform_Info. Some devices report the same platform string and are
' told apart by screen orientation or by the OrigName value under HKLM\Ident.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class Platforminfo

    ''' <summary>
    ''' Several names at the end reuse an existing member's value, so those names compare equal to
    ''' their originals, and converting such a value to text may yield either name.
    ''' </summary>
    Public Enum mögliche_Gerätetypen
        ''' <summary>
        ''' Left in _Gerätetyp when no pattern matches; the Gerätetyp property treats this value as
        ''' not yet detected.
        ''' </summary>
        unbekannt = 0
        Juniper_Allegro_MX = 1
        Juniper_MESA = 2
        Alrinor_CS_15 = 3
        Spectra_Precision_Ranger3 = 4
        Alrinor_TS_15 = 5
        Scepter_GeoHT = 6
        UniStrong_MG7_Pro_bzw_Stonex_S3 = 7
        Trimble_TSC3 = 8
        Getac_PS336 = 9
        Trimble_TSC2 = 10
        Alrinor_CS_10 = 11
        Getac_PS236 = 12
        SELVATRO_FC_25A = 13
        X86 = 14
        NAUTIZ_X3 = 15
        Trimble_CU = 16
        SELVATRO_FC_2600 = 17
        Alrinor_CS_20 = 18
        SELVATRO_FC_500 = 19
        Alrinor_TS_16 = 20
        South_X6 = 21
        IpaqWM2003_Mobile = 22
        PocketPcWM2003_Mobile = 23
        TC35_mit_Funkwiderstand_USBClient = 24
        TC1000_mit_gebrückter_RS232_Schnittstelle = 25
        GETAC_PS_336 = Getac_PS336
        Trimble_Ranger3 = Spectra_Precision_Ranger3
        GEOscan = 26
        GEOscan_Color = 27
        Motorola_MC70 = 28
        Juniper_SLATE = 29
        GEOmax_Zipp30 = 30
        Trimble_Ranger3_Slim = 31
        ALRINOR_GS15_Lattepulse = 32
        GEOmax_Zenith20SAP = 33
        EVT_Scan_GPS = 34
        GPS_iPaq = 35
        Trimble_Slate = 36
        MWTD_Side_View = 37
        NorbeTia_Ranger_I = 38
        NorbeTia_Ranger_II_HSPA = 39
        NorbeTia_Ranger_II_Alrinor = 40
        NorbeTia_Explorer_II = 41
        NorbeTia_Explorer_Alrinor = 42
        NorbeTia_Controller_I = 43
        NorbeTia_Controller_II = 44
        NorbeTia_250 = 45
        NorbeTia_480_Black = 46
        NorbeTia_480_Sand = 47
        GNSSA20 = 48
        NorbeTia_Windows_X86 = X86
        ' Devices 004 names that the detection above does not tell apart.
        Android_mind_1_5 = 49
        Aufsteckbarer_Scanner = 50
        BoulderNT_Juniper_MESA_Tactical_extended = 51
        Datalogic_Memor_1 = 52
        Dioptra = 53
        Dioptra_compact = 54
        Dolphin = 55
        EP30_QVGA = 56
        EP30_VGA = 57
        FC_8502_INTERMEC = 58
        FC_8520_HONEYWELL = 59
        Fujitsu_Siemens_Point_4600 = 60
        Gamin420 = 61
        Gigaset_SL740 = 62
        Gigaset_SL810 = 63
        Intermec_CK_3 = 64
        Intermec_CK_32 = 65
        JuniperSP20_am_iPAQ214_Android = 66
        JuniperSP25_am_iPAQ214_Android = 67
        Juniper_Archer = 68
        Juniper_MESA_am_Samsung_S5836_Folio100_Android = 69
        Juniper_SP25_am_Samsung_A201_XP = 70
        Juniper_SP25_am_iPAQ_214_Android = 71
        Juno = 72
        Nautiz_X5 = 73
        Netbook = 74
        OMNIA7 = 75
        PDA_XScale_PXA270_ARM_Mobile6 = 76
        PPC_DT50 = 77
        PPC_HTCHD2 = 78
        PPC_ICONIA_A500 = 79
        PPC_ICONP222 = 80
        PPC_IPAQ198 = 81
        PPC_MC50 = 82
        PPC_NOKIA810 = 83
        PPC_POCKETLOOX600 = 84
        PPC_TSTAR2 = 85
        PPC_WinEMBEDDED_WDC250 = 86
        PPC_WinEmbedded_CX50 = 87
        PPC_WinEmbedded_WBScanner = 88
        PPC_WinEmbedded_WT90 = 89
        Phone = 90
        SelvatroGMS2 = 91
        Symbol_MC35 = 92
        Symbol_MC55 = 93
        Symbol_MC_9000 = 94
        Thales_MobileMapper = 95
        Trimble_Nomad_2 = 96
        Trimble_Ranger_3eX_2004 = 97
        Trimble_Yuma = 98
        Trimble_Zeug_10 = 99
        komfortables_PDA = 100
        kompaktes_Handheld = 101
        ' Names 004 uses for devices listed above.
        Trimble_Ranger_3 = Spectra_Precision_Ranger3
        Trimble_TSC_2 = Trimble_TSC2
        Symbol_MC_70__MC_75__MC_75A_ = Motorola_MC70
        PPC_TRIMBLE_YUMA = Trimble_Yuma
    End Enum


    ''' <summary>
    ''' Action codes for SystemParametersInfo that copy a text value into the supplied buffer; each
    ''' is used once in GetOEM_and_Platform_Info.
    ''' </summary>
    Private Const SPI_GETOEMINFO As Integer = 258
    Private Const SPI_GETPLATFORMNAME As Integer = 260
    Private Const SPI_GETPLATFORMMANUFACTURER As Integer = 262


    ''' <summary>
    ''' Binds to the Windows CE core library with a StringBuilder as the output buffer, and uiParam
    ''' passes the buffer size. A nonzero return means success. Where the library is absent the call
    ''' throws, and the callers catch this.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="SystemParametersInfo", SetLastError:=True)> _
    Private Shared Function SystemParametersInfoString(ByVal uiAction As Integer, ByVal uiParam As Integer, ByVal pvParam As StringBuilder, ByVal fWinIni As Integer) As Integer
    End Function


    ''' <summary>
    ''' Nothing means not yet read. After Init each of the three strings is at least empty, so their
    ''' properties call Init only once.
    ''' </summary>
    Private Shared _OEM As String = Nothing
    Private Shared _PlatformName As String = Nothing
    Private Shared _Manufacturer As String = Nothing
    ''' <summary>
    ''' Stays unbekannt when no pattern matches, which makes every read of Gerätetyp run detection
    ''' again.
    ''' </summary>
    Private Shared _Gerätetyp As mögliche_Gerätetypen = mögliche_Gerätetypen.unbekannt

    ''' <summary>
    ''' Fills the three ByRef strings and, as a side effect, sets the shared _Gerätetyp. Branch
    ''' order matters because the first matching test wins, and a run that matches nothing leaves
    ''' _Gerätetyp unchanged.
    ''' </summary>
    Private Shared Sub GetOEM_and_Platform_Info(ByRef OEM As String, ByRef PlatformName As String, ByRef Manufacturer As String)

        ' Empty defaults keep the ByRef targets non-Nothing even when every native call fails or
        ' throws.
        OEM = ""
        PlatformName = ""
        Manufacturer = ""

        ' One 256-character buffer is reused for all three calls; a value is copied out only when
        ' its call reports success.
        Dim sb As StringBuilder = New StringBuilder(256)

        Try
            If SystemParametersInfoString(SPI_GETOEMINFO, sb.Capacity, sb, 0) <> 0 Then
                ' Ergebnis liegt im Stringbuilder
                OEM = sb.ToString()
            End If
        Catch ex As Exception
            OEM = ""
        End Try


        Try
            If SystemParametersInfoString(SPI_GETPLATFORMNAME, sb.Capacity, sb, 0) <> 0 Then
                ' Ergebnis liegt im Stringbuilder
                PlatformName = sb.ToString()
            End If
        Catch ex As Exception
            PlatformName = ""
        End Try

        Try
            If SystemParametersInfoString(SPI_GETPLATFORMMANUFACTURER, sb.Capacity, sb, 0) <> 0 Then
                ' Ergebnis liegt im Stringbuilder
                Manufacturer = sb.ToString()
            End If
        Catch ex As Exception
            Manufacturer = ""
        End Try

        ' Every comparison lowercases first, so matching ignores case. Later tests also Trim
        ' before an exact comparison, so surrounding spaces do not prevent a match.
        If PlatformName.ToLower.Contains("allegro") Then
            _Gerätetyp = mögliche_Gerätetypen.Juniper_Allegro_MX

        ElseIf PlatformName.ToLower.Contains("ranger 3") Then
            _Gerätetyp = mögliche_Gerätetypen.Spectra_Precision_Ranger3

        ElseIf PlatformName.ToLower.Contains("i.mx31") Then
            ' CS10 oder CS15
            If Screen.PrimaryScreen.Bounds.Height > Screen.PrimaryScreen.Bounds.Width Then
                ' Portrait bounds pick this value, e.g. 240 wide by 320 high gives 320 > 240.
                ' Landscape or square screens fall through to the registry check.
                _Gerätetyp = mögliche_Gerätetypen.Alrinor_CS_10
            Else
                ' A missing Ident key or OrigName value returns the empty default, which fails the
                ' ts prefix test and selects the else branch.
                Dim Originalname As String = RegRead_LocalMachine("Ident", "OrigName")
                ' Leading spaces and case are ignored, so " TS15" becomes "ts15" and matches.
                If Originalname.Trim.ToLower.StartsWith("ts") Then
                    _Gerätetyp = mögliche_Gerätetypen.Alrinor_TS_15
                Else
                    _Gerätetyp = mögliche_Gerätetypen.Alrinor_CS_15
                End If
            End If

        ElseIf PlatformName.ToLower.StartsWith("mesa") Then
            _Gerätetyp = mögliche_Gerätetypen.Juniper_MESA

        ElseIf PlatformName.ToLower = "howaytech" Then
            _Gerätetyp = mögliche_Gerätetypen.Scepter_GeoHT


        ElseIf OEM.ToLower = "unistrong" AndAlso PlatformName.ToLower = "mg7 pro" Then
            _Gerätetyp = mögliche_Gerätetypen.UniStrong_MG7_Pro_bzw_Stonex_S3

        ElseIf OEM.ToLower.StartsWith("tsc2") OrElse PlatformName.ToLower = "tsc2" Then
            _Gerätetyp = mögliche_Gerätetypen.Trimble_TSC2


        ElseIf OEM.ToLower.StartsWith("tsc3") OrElse PlatformName.ToLower = "tsc3" Then
            _Gerätetyp = mögliche_Gerätetypen.Trimble_TSC3

        ElseIf OEM.ToLower = "getac ps336" OrElse OEM.ToLower = "ti" AndAlso PlatformName.ToLower = "am3715" Then
            _Gerätetyp = mögliche_Gerätetypen.Getac_PS336

        ElseIf OEM.ToLower = "getac ps236" OrElse PlatformName.ToLower = "ps236" Then
            _Gerätetyp = mögliche_Gerätetypen.Getac_PS236

        ElseIf OEM.ToLower.Contains("ps535f1") OrElse PlatformName.ToLower.Contains("ps535f1") Then
            _Gerätetyp = mögliche_Gerätetypen.SELVATRO_FC_25A

        ElseIf PlatformName.ToLower.Contains("nautiz") AndAlso PlatformName.ToLower.Contains("x3") Then
            _Gerätetyp = mögliche_Gerätetypen.NAUTIZ_X3

        ElseIf OEM.ToLower.Trim = "trimble control unit" OrElse OEM.ToLower.Trim.Contains("trimble s3 control") Then
            _Gerätetyp = mögliche_Gerätetypen.Trimble_CU

        ElseIf OEM.ToLower.Trim = "hydrus luna" AndAlso PlatformName.ToLower.Trim = "hydrus2" Then
            _Gerätetyp = mögliche_Gerätetypen.SELVATRO_FC_2600

        ElseIf OEM.ToLower.Trim.StartsWith("texas") AndAlso PlatformName.ToLower.Trim = "sdp4430" Then
            ' Starts empty so that an exception from the registry read still leaves a string for
            ' the prefix test, which then selects the else branch.
            Dim orig_OEM_name As String = String.Empty
            Try
                orig_OEM_name = RegRead_LocalMachine("Ident", "OrigName")
            Catch ex As Exception

            End Try

            If orig_OEM_name.Trim.ToLower.StartsWith("ts") Then
                _Gerätetyp = mögliche_Gerätetypen.Alrinor_TS_16
            Else
                _Gerätetyp = mögliche_Gerätetypen.Alrinor_CS_20
            End If
        ElseIf OEM.ToLower.Trim.StartsWith("fc500") AndAlso PlatformName.ToLower.Trim = "archer2" Then
            _Gerätetyp = mögliche_Gerätetypen.SELVATRO_FC_500

        ElseIf OEM.ToLower.Trim.StartsWith("geofanci") AndAlso PlatformName.ToLower.Trim = "zms-08" Then
            _Gerätetyp = mögliche_Gerätetypen.South_X6

        End If

    End Sub


    ''' <summary>
    ''' Pfad is relative to HKEY_LOCAL_MACHINE, and Using disposes the opened key on both return
    ''' paths.
    ''' </summary>
    Private Shared Function RegRead_LocalMachine(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String

        ' OpenSubKey returns Nothing when the key is missing, so a missing key or value
        ' yields DefaultWert. CStr converts non-string values.
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(Pfad)
            If key Is Nothing Then
                Return DefaultWert
            End If
            Return CStr(key.GetValue(Feldname, DefaultWert))
        End Using

    End Function


    ''' <summary>
    ''' Reruns the whole detection, overwriting all three cached strings; _Gerätetyp changes only
    ''' when a pattern matches.
    ''' </summary>
    Private Shared Sub Init()
        GetOEM_and_Platform_Info(_OEM, _PlatformName, _Manufacturer)
    End Sub


    ''' <summary>
    ''' Each string property triggers Init only while its own field is Nothing, so the first read of
    ''' any of them also fills the other two.
    ''' </summary>
    Public Shared ReadOnly Property OEM As String
        Get
            If _OEM Is Nothing Then
                Init()
            End If
            Return _OEM
        End Get
    End Property

    Public Shared ReadOnly Property PlatformName As String
        Get
            If _PlatformName Is Nothing Then
                Init()
            End If
            Return _PlatformName
        End Get
    End Property

    Public Shared ReadOnly Property Manufacturer As String
        Get
            If _Manufacturer Is Nothing Then
                Init()
            End If
            Return _Manufacturer
        End Get
    End Property


    ''' <summary>
    ''' Unlike the string properties, this checks for unbekannt rather than Nothing. On an
    ''' unrecognised device, every read therefore repeats the native calls and any registry lookups,
    ''' and it also refreshes the cached strings.
    ''' </summary>
    Public Shared ReadOnly Property Gerätetyp As mögliche_Gerätetypen
        Get
            If _Gerätetyp = mögliche_Gerätetypen.unbekannt Then
                Init()
            End If
            Return _Gerätetyp
        End Get
    End Property


End Class
