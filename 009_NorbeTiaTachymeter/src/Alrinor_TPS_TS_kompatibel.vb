Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Tachymeter.Parameter

''' <summary>
''' GeoCOM driver for the Alrinor TPS/TS robotic instruments. Measuring, turning, ATR, laser,
''' track light, tilt and plummet are the TPS1200 requests of the base class; this class adds lock,
''' search, battery, atmosphere, face change, tracking and the camera. Every request is
''' "\n%R1Q,&lt;code&gt;:&lt;args&gt;\r\n", every reply "%R1P,0,0:&lt;RC&gt;,&lt;values&gt;", RC 0 is success.
''' </summary>
Public MustInherit Class Alrinor_TPS_TS_kompatibel
    Inherits Alrinor_TPS_1200

    Private _Timeout_ms As Integer = 25000
    Private _Trackingmodus_aktiv As Boolean = False
    Private _Trackingthread As Threading.Thread

    Public Enum eCamResolution
        CAM_RES_2560x1920 = 0
        CAM_RES_1280x960 = 1
        CAM_RES_640x480 = 2
        CAM_RES_320x240 = 3
        CAM_RES_160x120 = 4
    End Enum

    Public Enum eCamCompression
        CAM_COMP_JPEG = 0
        CAM_COMP_RAW = 1
    End Enum

    Public Enum eJPEGQuality
        CAM_JPEG_COMPR_STANDARD = 0
        CAM_JPEG_COMPR_BEST = 1
        CAM_JPEG_COMPR_IGNORE = 2
    End Enum

    ''' <summary>
    ''' Sends one GeoCOM request and reads its reply. Returns the reply's return code, -1 when the
    ''' link fails or the reply is no GeoCOM reply.
    ''' </summary>
    Protected Function GeoCOM_Anfrage(ByVal Anfrage As String, ByRef Antwort As String, Optional ByVal Timeout As Integer = -1) As Integer
        Antwort = String.Empty
        If Not SchnittstellenManager_Öffnen(True) Then Return -1
        If Not SchnittstellenManager_sende_Daten(vbLf & "%R1Q," & Anfrage & vbCrLf, 5000) Then Return -1
        If Not SchnittstellenManager_empfange_Daten(Antwort, 10, If(Timeout > 0, Timeout, _Timeout_ms)) Then Return -1
        Antwort = Antwort.Trim(Chr(0), Chr(13), Chr(10), " "c)
        Return Alrinor.RC_bilden(Antwort)
    End Function

    ''' <summary>
    ''' The values after the return code, e.g. "%R1P,0,0:0,1.5,2" gives {"1.5", "2"}.
    ''' </summary>
    Protected Shared Function GeoCOM_Werte(ByVal Antwort As String) As String()
        Dim Teile() As String = Antwort.Substring(Antwort.IndexOf(":") + 1).Split(","c)
        Dim Werte(Teile.Length - 2) As String
        Array.Copy(Teile, 1, Werte, 0, Teile.Length - 1)
        Return Werte
    End Function

    Private Shared Function Zahl(ByVal Wert As String) As Double
        Return Val(Wert.Trim)
    End Function

    Public Overrides Function auf_Prisma_einloggen() As Integer
        Dim Antwort As String = String.Empty
        Return GeoCOM_Anfrage("9013:", Antwort)   'AUT_LockIn
    End Function

    Public Overrides Function Lockstatus() As Boolean
        Dim Antwort As String = String.Empty
        ' MOT_ReadLockStatus: 1 = locked in
        If GeoCOM_Anfrage("6021:", Antwort) <> 0 Then Return False
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        Return Werte.Length > 0 AndAlso Zahl(Werte(0)) = 1
    End Function

    Public Overrides Function ATR_Lock_An_Aus(ByVal Einschalten As Boolean) As Integer
        Dim Antwort As String = String.Empty
        Return GeoCOM_Anfrage("18007:" & If(Einschalten, "1", "0"), Antwort)   'AUS_SetUserLockState
    End Function

    Public Overrides Function ATR_Lock_Status() As Boolean
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("18008:", Antwort) <> 0 Then Return False   'AUS_GetUserLockState
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        Return Werte.Length > 0 AndAlso Zahl(Werte(0)) = 1
    End Function

    ''' <summary>
    ''' Searches the prism in the window of the settings Prismensuche_Sektor_H / _V (gon) and locks
    ''' on it when automatisch_Einloggen is set. "cancel" only raises the cancel flag.
    ''' </summary>
    Public Overrides Function Prismensuche(ByVal Modus As String) As Integer
        If Modus.ToLower.Trim = "cancel" Then
            Prismensuche_abbrechen_lokal = True
            Return 0
        End If
        Prismensuche_läuft_lokal = True
        Try
            Statusmeldung(eStatusmeldung.Prisma_suchen)
            Dim Antwort As String = String.Empty
            Dim H As Double = Gradmaß_zu_Bogenmaß(Val(Spezielle_Einstellung(eSpezielle_Einstellung.Prismensuche_Sektor_H)))
            Dim V As Double = Gradmaß_zu_Bogenmaß(Val(Spezielle_Einstellung(eSpezielle_Einstellung.Prismensuche_Sektor_V)))
            Dim RC As Integer = GeoCOM_Anfrage("9029:" & LTrim(Str(H)) & "," & LTrim(Str(V)) & ",0", Antwort)   'AUT_Search
            If RC = 0 AndAlso automatisch_Einloggen AndAlso Not Prismensuche_abbrechen_lokal Then RC = auf_Prisma_einloggen()
            Return RC
        Finally
            Prismensuche_läuft_lokal = False
            Statusmeldung(eStatusmeldung.leer)
        End Try
    End Function

    ''' <summary>
    ''' CSV_CheckPower: capacity in percent, returned as 0.0 to 1.0; -1 on error.
    ''' </summary>
    Public Overrides Function Batteriestatus() As Double
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("5039:", Antwort) <> 0 Then Return -1
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        If Werte.Length = 0 Then Return -1
        Return Zahl(Werte(0)) / 100
    End Function

    ''' <summary>
    ''' TMC_GetAtmCorr: wave length, pressure (hPa), dry and wet temperature (°C).
    ''' </summary>
    Public Overrides Function GetAtmCorr(ByRef Temperatur As Double, ByRef Luftdruck As Double) As Boolean
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("2029:", Antwort) <> 0 Then Return False
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        If Werte.Length < 3 Then Return False
        Luftdruck = Zahl(Werte(1))
        Temperatur = Zahl(Werte(2))
        Return True
    End Function

    ''' <summary>
    ''' TMC_SetAtmCorr with the instrument's own wave length; the wet temperature is set equal to the
    ''' dry one.
    ''' </summary>
    Public Overrides Function SetAtmCorr(ByVal Temperatur As Double, ByVal Luftdruck As Double) As Boolean
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("2029:", Antwort) <> 0 Then Return False
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        If Werte.Length < 1 Then Return False
        Return GeoCOM_Anfrage("2028:" & Werte(0).Trim & "," & LTrim(Str(Luftdruck)) & "," & LTrim(Str(Temperatur)) & "," & LTrim(Str(Temperatur)), Antwort) = 0
    End Function

    ''' <summary>
    ''' TMC_GetAngle5: Hz and V in radians, returned in gon rounded to four decimals as in Messen.
    ''' </summary>
    Public Overrides Function Richtung_und_Zenitwinkel_messen(ByRef Richtung As Double, ByRef Zenit As Double) As Boolean
        Richtung = 0 : Zenit = 0
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("2107:1", Antwort) <> 0 Then Return False
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        If Werte.Length < 2 Then Return False
        Richtung = Runden(Bogenmaß_zu_Gradmaß(Zahl(Werte(0))), 4)
        Zenit = Runden(Bogenmaß_zu_Gradmaß(Zahl(Werte(1))), 4)
        Return True
    End Function

    ''' <summary>
    ''' TMC_GetFace (0 = face I) and, when the telescope is in the other face, AUT_ChangeFace.
    ''' </summary>
    Public Overrides Function Lage_wechseln(ByVal Lage_1_2 As Boolean) As Boolean
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("2026:", Antwort) <> 0 Then Return False
        Dim Werte() As String = GeoCOM_Werte(Antwort)
        If Werte.Length > 0 AndAlso (Zahl(Werte(0)) = 0) = Lage_1_2 Then Return True
        Return GeoCOM_Anfrage("9028:0,0,0", Antwort) = 0
    End Function

    Public Overrides Function Trackingmodus_einschalten() As Boolean
        If _Trackingmodus_aktiv Then Return True
        Trackingmodus_S_lokal = 0 : Trackingmodus_R_lokal = 0 : Trackingmodus_Z_lokal = 0
        Dim Antwort As String = String.Empty
        If Not Lockstatus() AndAlso auf_Prisma_einloggen() <> 0 Then Return False
        ' TMC_DoMeasure with continuous distance (tracking)
        If GeoCOM_Anfrage("2008:8,1", Antwort) <> 0 Then Return False
        _Trackingmodus_aktiv = True
        Dim trThread As New Threading.Thread(AddressOf Trackingmodus)
        trThread.IsBackground = True
        _Trackingthread = trThread
        trThread.Start()
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do While Trackingmodus_S_lokal = 0 AndAlso sw.ElapsedMilliseconds < 5000
            Threading.Thread.Sleep(50)
        Loop
        If Trackingmodus_S_lokal = 0 Then Trackingmodus_ausschalten()
        Return Trackingmodus_S_lokal <> 0
    End Function

    Public Overrides Function Trackingmodus_ausschalten() As Boolean
        If Not _Trackingmodus_aktiv Then Return True
        _Trackingmodus_aktiv = False
        If _Trackingthread IsNot Nothing Then _Trackingthread.Join()
        Dim Antwort As String = String.Empty
        GeoCOM_Anfrage("2008:0,1", Antwort)   'TMC_DoMeasure stop
        Trackingmodus_S_lokal = 0 : Trackingmodus_R_lokal = 0 : Trackingmodus_Z_lokal = 0
        Return True
    End Function

    ''' <summary>
    ''' Polls TMC_GetSimpleMea (Hz, V in radians, slope distance in m) while tracking is on.
    ''' </summary>
    Private Sub Trackingmodus()
        Do While _Trackingmodus_aktiv
            Dim Antwort As String = String.Empty
            If GeoCOM_Anfrage("2108:1000,1", Antwort, 2000) = 0 Then
                Dim Werte() As String = GeoCOM_Werte(Antwort)
                If Werte.Length >= 3 AndAlso _Trackingmodus_aktiv Then
                    Trackingmodus_R_lokal = Runden(Bogenmaß_zu_Gradmaß(Zahl(Werte(0))), 4)
                    Trackingmodus_Z_lokal = Runden(Bogenmaß_zu_Gradmaß(Zahl(Werte(1))), 4)
                    Trackingmodus_S_lokal = Int(Zahl(Werte(2)) * 1000 + 0.5) / 1000
                End If
            End If
            Threading.Thread.Sleep(100)
        Loop
    End Sub

#Region "Kamera"
    ''' <summary>
    ''' Takes a photo with the overview camera (camera 0) into the instrument's image folder under the
    ''' given name. False when the instrument refuses any step.
    ''' </summary>
    Public Function Foto_erstellen(ByVal Dateiname As String, ByVal Auflösung As eCamResolution, ByVal Kompression As eCamCompression, ByVal Qualität As eJPEGQuality, ByVal Überschreiben As Boolean) As Boolean
        Dim Antwort As String = String.Empty
        If GeoCOM_Anfrage("23608:0," & CInt(Auflösung), Antwort) <> 0 Then Return False        'CAM_SetResolution
        If GeoCOM_Anfrage("23609:0," & CInt(Kompression), Antwort) <> 0 Then Return False       'CAM_SetCompressionType
        If GeoCOM_Anfrage("23610:0," & CInt(Qualität), Antwort) <> 0 Then Return False          'CAM_SetJPEGCompressionQuality
        If GeoCOM_Anfrage("23619:0,""" & Dateiname & """," & If(Überschreiben, "1", "0"), Antwort) <> 0 Then Return False   'CAM_SetActualImageName
        Return GeoCOM_Anfrage("23623:0", Antwort, 30000) = 0                                     'CAM_TakeImage
    End Function

    ''' <summary>
    ''' Copies the photos named Dateiname*.jpg from the instrument into Pfad (FTR download, blocks as
    ''' hex text). Returns the number of files copied.
    ''' </summary>
    Public Function Fotos_übertragen(ByVal Pfad As String, ByVal Dateiname As String) As Integer
        Dim Antwort As String = String.Empty
        Dim Anzahl As Integer = 0
        ' FTR_SetupList / FTR_List: names of the image files
        If GeoCOM_Anfrage("23306:1,0,""""", Antwort) <> 0 Then Return 0
        Dim Dateien As New List(Of String)
        Do
            If GeoCOM_Anfrage("23307:" & If(Dateien.Count = 0, "0", "1"), Antwort) <> 0 Then Exit Do
            Dim Werte() As String = GeoCOM_Werte(Antwort)
            If Werte.Length < 2 Then Exit Do
            Dim Name As String = Werte(1).Trim.Trim(""""c)
            If Name.StartsWith(Dateiname, StringComparison.OrdinalIgnoreCase) Then Dateien.Add(Name)
            If Zahl(Werte(0)) = 1 Then Exit Do   'letzter Eintrag
        Loop
        For Each Name As String In Dateien
            ' FTR_SetupDownload: number of blocks; FTR_Download: block n as hex text
            If GeoCOM_Anfrage("23303:1,0,""" & Name & """,450", Antwort) <> 0 Then Continue For
            Dim Blöcke As Integer = CInt(Zahl(GeoCOM_Werte(Antwort)(0)))
            Dim Daten As New List(Of Byte)
            For Block As Integer = 1 To Blöcke
                If GeoCOM_Anfrage("23304:" & Block, Antwort) <> 0 Then Exit For
                Dim Hex As String = GeoCOM_Werte(Antwort)(0).Trim.Trim("'"c, """"c)
                For i As Integer = 0 To Hex.Length - 2 Step 2
                    Daten.Add(Convert.ToByte(Hex.Substring(i, 2), 16))
                Next
            Next
            GeoCOM_Anfrage("23305:", Antwort)   'FTR_AbortDownload (Ende)
            IO.File.WriteAllBytes(IO.Path.Combine(Pfad, Name), Daten.ToArray)
            Anzahl += 1
        Next
        Return Anzahl
    End Function
#End Region

End Class
