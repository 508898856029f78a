' Answers device questions for the rest of the program by switching on Platforminfo.Gerätetyp and
' forwarding to the matching hardware layer. That layer is JSAPI for GEOscan models, the
' GETAC_PS_336 or Trimble_Ranger3 wrapper, registry keys, OpenNETCF power status or InTheHand
' Bluetooth. Most members catch every exception and fall back to an empty string, False or 0, so
' an unsupported device type and a failed call look the same to callers. The brightness members
' use Externe_Stromversorgung to pick the AC or DC registry value. The Ranger3/MC70 compass
' heading reads through the handle that Trimble_Ranger3.CompassOpen stores.
Imports System.Runtime.InteropServices

Imports System.IO
Imports System.Xml.XPath
Imports System.Net
Imports Microsoft.Win32
Imports InTheHand
Imports InTheHand.Net.Bluetooth
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports NorbeTia.Platforminfo

Public Class Geräteinformationen
    Private Shared _unterstützt_Kompass_Cache As Boolean = False

#Region "Device_ID und Device_Name"
    ''' <summary>
    ''' Fills a 20-byte buffer through NativeMethods.GetDeviceUniqueID, salted with the ASCII bytes
    ''' of appData, or of the DeviceID resource string when appData is empty. The buffer is returned
    ''' whether or not the call worked. Funktion_implementiert is the only signal and is set False
    ''' when the call throws, so callers must check it before using the bytes.
    ''' </summary>
    Public Shared Function GetDevice_ID(ByRef Funktion_implementiert As Boolean, Optional ByVal appData As String = "") As Byte()
        ''Funktion_implementiert ist True wenn die neue Funktion aufgerufen wurde
        Const DeviceIDVersion As Int32 = 1 'this is value have to be 1
        Dim pbDeviceIDOutput() As Byte     'Byte-array that receives Device-ID
        Dim pcbDeviceIDOutput As Int32     'Receives number of bytes written to pbDeviceIDOutput 
        Dim pbApplicationData() As Byte    'Byte-array that contains the application data

        If appData = "" Then appData = My.Resources.DeviceID
        pbApplicationData = System.Text.Encoding.ASCII.GetBytes(appData)
        Dim ret As Integer
        ' The size serves both as the allocated length and as the capacity passed to the native
        ' call, so the two stay in step.
        pcbDeviceIDOutput = 20
        ReDim pbDeviceIDOutput(pcbDeviceIDOutput - 1)
        Try
            ret = NativeMethods.GetDeviceUniqueID( _
            pbApplicationData, _
            pbApplicationData.Length, _
            DeviceIDVersion, _
            pbDeviceIDOutput, _
            pcbDeviceIDOutput)
            Funktion_implementiert = True
        Catch ex As System.Exception
            Funktion_implementiert = False
        End Try
        Return pbDeviceIDOutput
    End Function

    ''' <summary>
    ''' Seriennummer des Gerätes
    ''' </summary>
    Public Shared Function GetDevice_Serial() As String

        ' Only GEOscan models and the GETAC_PS_336 have a serial source; every other type, and any
        ' exception from the vendor APIs, falls through to an empty string.
        Try

            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.GEOscan, Platforminfo.mögliche_Gerätetypen.GEOscan_Color
                    Return JSAPI.Device.SerialNumber()

                Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    ' The wrapper also returns an empty string when its native call reports
                    ' failure; on success it turns its fixed 8-char buffer into the result.
                    Return GETAC_PS_336.GetSerialNumber()
            End Select
        Catch ex As System.Exception
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Produktname des Gerätes 
    ''' </summary>
    Public Shared Function GetDevice_Name() As String
        Dim tmp As String
        Try
            ' The trimmed host name is used as the device name; any DNS failure yields an empty
            ' string.
            tmp = System.Net.Dns.GetHostName.Trim
        Catch ex As System.Exception
            tmp = String.Empty
        End Try

        Return tmp
    End Function

    ''' <summary>
    ''' Geräte-Bluetooth-MAC-Adresse
    ''' </summary>
    Public Shared Function GetBluetoothMAC() As String
        Dim tmp As String
        Try
            ' Any exception while reading the primary radio's local address ends in an empty
            ' string.
            tmp = BluetoothRadio.PrimaryRadio.LocalAddress.ToString.Trim
        Catch ex As System.Exception
            tmp = String.Empty
        End Try

        Return tmp
    End Function

    ''' <summary>
    ''' Name des Hardware-Besitzers. Kann von der Software anhand dieser Information feststellen, ob das Gerät jemand anderem gehört als dem Lizenzinhaber
    ''' Falls ein Besitzername festgelegt wurde, wird dieser geliefert, ansonsten ein leerer String
    ''' </summary>
    Public Shared Function GetOwnerName() As String
        ' Reads the owner under HKCU\ControlPanel\Owner. A string value called name wins;
        ' otherwise the binary owner value is used after its zero bytes are dropped and the rest
        ' is decoded as UTF-8. The result is then cut to its first line, trimmed and stripped of
        ' control characters.
        Dim tmp As String = String.Empty
        Try
            Const RegHomeKey As String = "ControlPanel\Owner"
            Using myReg As RegistryKey = Registry.CurrentUser.OpenSubKey(RegHomeKey)
                If myReg Is Nothing Then Return String.Empty
                'siehe SK03-210
                Dim enthält_Schlüsselwort_Name As Boolean
                ' This first pass only records whether a name value exists, so the second pass can
                ' skip the owner bytes whatever order GetValueNames returns.
                For Each s As String In myReg.GetValueNames
                    If s.ToLower = "name" Then
                        enthält_Schlüsselwort_Name = True
                        Exit For
                    End If
                Next
                For Each sValue As String In myReg.GetValueNames
                    ' Value names match case-insensitively; values with any other name are
                    ' ignored.
                    Select Case sValue.ToLower
                        Case Is = "name"
                            tmp = myReg.GetValue(sValue, String.Empty)
                        Case Is = "owner"
                            If enthält_Schlüsselwort_Name = False Then
                                ' Zero bytes are removed before decoding, so bytes 'A',0,'B',0
                                ' give "AB"; if every byte is zero, ByteArray2 keeps its initial
                                ' single 0, which the final control-character strip removes.
                                Dim ByteArray() As Byte = myReg.GetValue(sValue, String.Empty)
                                Dim ByteArray2() As Byte = New Byte() {0}
                                Dim Zähler As Integer = 0
                                For I As Integer = 0 To ByteArray.Length - 1
                                    If ByteArray(I) <> 0 Then
                                        ReDim Preserve ByteArray2(Zähler)
                                        ByteArray2(Zähler) = ByteArray(I)
                                        Zähler = Zähler + 1
                                    End If
                                Next
                                tmp = Geräteinformationen.ByteArrayToString(ByteArray2)
                            End If
                    End Select
                    ' Stops at the first value that produced text; an empty name value lets the
                    ' loop continue, but the owner branch stays skipped because a name value
                    ' exists.
                    If tmp <> String.Empty Then Exit For
                Next

            End Using
        Catch ex As Exception
            tmp = String.Empty
        End Try

        'mitunter werden weitere Felder mit \r\n Cr\Lf getrennt zurückgegeben.
        If tmp.Contains(Environment.NewLine) Then
            ' Keeps only the first entry.
            tmp = tmp.Split(Environment.NewLine)(0)
        End If

        Return String_entferne_nicht_druckbare_Zeichen(tmp.Trim)
    End Function

    Private Shared Function String_entferne_nicht_druckbare_Zeichen(ByVal Wert As String) As String

        ' Removes every character from U+0000 to U+001F, such as tabs and NULs; space and
        ' everything above it are kept.
        Return Regex.Replace(Wert, "[\x00-\x1f]", "")
    End Function

    Public Shared Function ByteArrayToString(ByVal arr() As Byte) As String
        Dim enc As UTF8Encoding = New UTF8Encoding()
        ' Decodes the whole array as UTF-8; this default encoder substitutes invalid sequences
        ' instead of throwing.
        Return enc.GetString(arr, 0, arr.Length)
    End Function

    Public Shared Function GetMD5(ByVal stringToHash As String) As String
        Dim tmp As String = String.Empty
        Using MyMD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            ' ASCII encoding turns each non-ASCII character into '?' before hashing, so such
            ' strings can share a hash.
            Dim sArr1() As Byte = System.Text.Encoding.ASCII.GetBytes(stringToHash)
            Dim sArr2() As Byte = MyMD5.ComputeHash(sArr1)
            For Each sArr3 As Byte In sArr2
                ' Each of the 16 digest bytes becomes two lowercase hex digits, giving a
                ' 32-character string.
                tmp = tmp & sArr3.ToString("x2")
            Next
        End Using
        Return tmp
    End Function

#End Region

#Region "Display"

    ''' <summary>
    ''' Display gesperrt
    ''' </summary>
    ''' <remarks>
    ''' Touchscreen als Eingabegerät deaktivieren.
    ''' Display wird in erster Instanz zwar nicht gesperrt, aber verursacht so ungewollte Eingaben.
    '''</remarks>
    Public Shared Property Display_gesperrt() As Boolean
        Get
            ' Only the monochrome GEOscan can lock its touchscreen; every other type, and a
            ' failing JSAPI call, reports unlocked.
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.GEOscan
                    Try
                        Return Not JSAPI.Input.Touchscreen.Enabled
                    Catch ex As Exception
                    End Try
            End Select
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Locking disables the touchscreen as input; on other device types the value is
            ' dropped without effect.
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.GEOscan
                    Try
                        JSAPI.Input.Touchscreen.Enabled = Not value
                    Catch ex As System.Exception
                    End Try
            End Select
        End Set
    End Property

    Public Shared ReadOnly Property unterstützt_Helligkeitsregelung() As Boolean
        Get
            Select Case Platforminfo.Gerätetyp
                ' This list matches the device types that Display_Helligkeit handles; keep both in
                ' step when adding a type.
                Case Platforminfo.mögliche_Gerätetypen.GEOscan, Platforminfo.mögliche_Gerätetypen.GEOscan_Color, Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70, Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Display-Helligkeit
    ''' </summary>
    ''' <returns>Wert zwischen 0 ans 255</returns>
    Public Shared Property Display_Helligkeit() As Integer

        Get
            ' Reports brightness on a 0–255 scale. GEOscan models pass the JSAPI value through
            ' unchanged, while the other types convert from their own scale; unknown types and
            ' failures return 0.
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.GEOscan, Platforminfo.mögliche_Gerätetypen.GEOscan_Color
                    Try
                        Return JSAPI.Display.Backlight.Brightness.Current
                    Catch ex As System.Exception
                    End Try

                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70
                    Try
                        Dim tmp As String
                        ' AC and DC brightness are stored separately, so the one for the current
                        ' power source is read.
                        If Externe_Stromversorgung Then
                            tmp = Funktionen.RegRead_CurrentUser("ControlPanel\Backlight", "ACbrightness", "-1")
                        Else
                            tmp = Funktionen.RegRead_CurrentUser("ControlPanel\Backlight", "DCbrightness", "-1")
                        End If

                        If tmp <> "-1" AndAlso IsNumeric(tmp) Then
                            ' Registry levels run 0–25 and are stretched to 0–255: a stored 10
                            ' becomes CInt(10 × 10.2) = 102.
                            Return CInt(Convert.ToInt32(tmp) * (255.0 / 25.0))
                        End If
                    Catch ex As System.Exception

                    End Try

                Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Try
                        ' The GETAC wrapper scales its native level by 255/8 and returns 0 if the
                        ' read fails.
                        Return GETAC_PS_336.BackLight_Level
                    Catch ex As Exception
                    End Try

            End Select
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            ' Clamps the input. Negatives become 0, and anything above 245 is raised straight to
            ' 255, so 250 is set as full brightness.
            If value < 0 Then
                value = 0
            ElseIf value > 245 Then
                value = 255
            ElseIf value > 255 Then
                value = 255
            End If

            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.GEOscan, Platforminfo.mögliche_Gerätetypen.GEOscan_Color
                    Try
                        JSAPI.Display.Backlight.Brightness.Current = value
                    Catch ex As System.Exception
                    End Try

                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70
                    Try
                        ' Converts back to the 0–25 registry scale: 128 × 25/255 = 12.55, rounded
                        ' to 13. Reading that back gives CInt(13 × 10.2) = 133, so a round trip
                        ' need not return the value that was set.
                        Dim tmp As Integer = Math.Round(value * (25.0 / 255.0))

                        ' Only the setting for the current power source changes; the other keeps
                        ' its old value.
                        If Externe_Stromversorgung Then
                            Funktionen.RegWrite_CurrentUser("ControlPanel\Backlight", "ACbrightness", tmp)
                        Else
                            Funktionen.RegWrite_CurrentUser("ControlPanel\Backlight", "DCbrightness", tmp)
                        End If

                        'Änderungen müssen mit einem Event signalisiert werden.
                        Trimble_Ranger3.BackLightChangeEvent()

                    Catch ex As System.Exception
                    End Try

                Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Try
                        ' The GETAC wrapper divides by 255/8 before passing the level to its
                        ' native setter.
                        GETAC_PS_336.BackLight_Level = value
                    Catch ex As System.Exception
                    End Try

            End Select

        End Set
    End Property

#End Region

#Region "Ladezustand    "

    ''' <summary>
    ''' Gleichstrombuchse mit dem Netz verbunden und Batterie wird geladen
    ''' </summary>
    Public Shared ReadOnly Property Batterie_wird_geladen() As Boolean
        Get
            Try
                ' Any failure to query the power status counts as not charging.
                Return OpenNETCF.Windows.Forms.SystemInformation2.PowerStatus.BatteryChargeStatus = OpenNETCF.Windows.Forms.BatteryChargeStatus.Charging
            Catch ex As System.Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gleichstrombuchse mit dem Netz verbunden. Batterie muss nicht geladen werden.
    ''' </summary>
    Public Shared ReadOnly Property Externe_Stromversorgung() As Boolean
        Get
            Try
                ' True when the AC line is online; this also selects the AC versus DC brightness
                ' keys. Query failures count as battery power.
                Return OpenNETCF.Windows.Forms.SystemInformation2.PowerStatus.PowerLineStatus = OpenNETCF.Windows.Forms.PowerLineStatus.Online
            Catch ex As System.Exception
                Return False
            End Try
        End Get
    End Property

#End Region


#Region "Kompass"

    Public Shared ReadOnly Property unterstützt_Kompass() As Boolean
        Get
            Select Case Platforminfo.Gerätetyp
                ' The MC70 uses the Trimble_Ranger3 compass code, as Kompass_Richtung shows.
                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70, Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Kompass Richtung liefern 0-360°
    ''' </summary>
    Public Shared ReadOnly Property Kompass_Richtung() As Integer
        Get
            ' On failure, Ranger3 and MC70 return -1 from the driver wrapper and the GETAC returns
            ' 0. Any other type also gets 0, because no branch returns a value for it.
            Select Case Platforminfo.Gerätetyp

                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70
                    Return Trimble_Ranger3.CompassGetHeading()

                Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Return GETAC_PS_336.CompassGetHeading()
            End Select
        End Get

    End Property

#End Region

#Region "Wäge-Software"

    ''' <summary>
    ''' Die Geräte unterstützen einen direken Zugriff auf die DBX-Datei und daher eine Wägesoftware
    ''' </summary>
    Public Shared ReadOnly Property unterstützt_DBX_Zugriff() As Boolean
        Get
            Select Case Platforminfo.Gerätetyp
                ' Only these three types report DBX access; the explicit False list names known
                ' types without it and behaves like Case Else.
                Case Platforminfo.mögliche_Gerätetypen.Juniper_SLATE, Platforminfo.mögliche_Gerätetypen.GEOmax_Zipp30, Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3_Slim
                    Return True
                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.ALRINOR_GS15_Lattepulse, Platforminfo.mögliche_Gerätetypen.Motorola_MC70, Platforminfo.mögliche_Gerätetypen.GETAC_PS_336, Platforminfo.mögliche_Gerätetypen.GEOmax_Zenith20SAP
                    Return False
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region "GPS-Device"

    Public Shared ReadOnly Property hat_unterstütztes_GPS_Modul() As Boolean
        Get
            Select Case Platforminfo.Gerätetyp
                ' Five device types, including GPS_iPaq in its own branch, report a supported GPS
                ' module; the GETAC is listed explicitly as unsupported.
                Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Motorola_MC70, Platforminfo.mögliche_Gerätetypen.Juniper_Mesa, Platforminfo.mögliche_Gerätetypen.EVT_Scan_GPS
                    Return True
                Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                    Return False
                Case Platforminfo.mögliche_Gerätetypen.GPS_iPaq
                    Return True
                Case Else
                    Return False
            End Select

        End Get
    End Property
#End Region

    Public Shared ReadOnly Property unterstützt_WaitCursor() As Boolean
        Get

            ' Every device type shows the wait cursor except Trimble_Slate, which is a separate
            ' enum member from Juniper_SLATE.
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.Trimble_Slate
                    Return False
                Case Else
                    Return True
            End Select
        End Get

    End Property

    Public Shared ReadOnly Property unterstützt_Alrinor_Radiohandle_LongRangeBT() As Boolean
        Get

            Select Case Platforminfo.Gerätetyp
                ' Only these two types report support for the long-range Bluetooth radio handle.
                Case Is = Platforminfo.mögliche_Gerätetypen.Juniper_SLATE, Platforminfo.mögliche_Gerätetypen.MWTD_Side_View
                    Return True
                Case Else
                    Return False
            End Select
        End Get

    End Property

End Class
