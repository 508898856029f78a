' Shared helpers for the Funktionen class. They cover byte-level file reading and writing with
' error dialogs, expansion of point-number ranges into lists, WAV playback on pool threads and the
' wave-out volume, and user messages about missing point data or coordinate differences. They also
' handle the ALT/NEU point distinction: classifying a calculation step's point, merging a point's
' Lagen and Höhen, averaging an old and a new position through frmMittelung, and sorting point
' lists. Several members read the shared project list Punkte and the shared form field
' myfrmMittelung.
Imports System.IO
Imports GEO_mobile.GEOINT_INI.INIWert
Imports System.Runtime.InteropServices

Partial Public NotInheritable Class Funktionen

    ''' <summary>
    ''' Returns Nothing both when the file is missing (silently) and after any read error (after
    ''' showing Fehlerdialog), so callers must check for Nothing. FileShare.ReadWrite lets the file
    ''' be read while another process still has it open for writing.
    ''' </summary>
    Public Shared Function ReadAllBytes(ByVal Dateiname As String) As Byte()
        Try
            If File.Exists(Dateiname) Then
                Using fs As FileStream = New FileStream(Dateiname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ' The array is sized from the stream length, so a zero-length file yields an
                    ' empty array rather than Nothing.
                    Dim myBytes(CInt(fs.Length) - 1) As Byte
                    fs.Read(myBytes, 0, CInt(fs.Length))
                    fs.Close()
                    Return myBytes
                End Using
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Einlesen der Datei '" & Dateiname & "'!")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' FileMode.Create overwrites an existing file and truncates it to the new contents. The result
    ''' is True on success and False after an error dialog.
    ''' </summary>
    Public Shared Function WriteAllBytes(ByVal Dateiname As String, ByVal bytes() As Byte) As Boolean
        Try
            Using fs As FileStream = New FileStream(Dateiname, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                fs.Write(bytes, 0, bytes.Length)
                fs.Close()
            End Using

            Return True
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Schreiben der Datei '" & Dateiname & "'!")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expands the range von..bis into point numbers as strings with a point as decimal separator.
    ''' If only one bound is numeric, that bound alone is returned; if neither is, the list is
    ''' empty. Equal bounds return the trimmed input unchanged without consulting Punkte or
    ''' mögliche_Werte.
    ''' </summary>
    Public Shared Function Nummernliste_anhand_Bereich(ByVal von As String, ByVal bis As String, ByVal nur_mit_im_Projekt_vorhandenen_Punkten As Boolean, Optional ByVal mögliche_Werte As List(Of String) = Nothing, Optional ist_Integer_Liste As Boolean = False) As List(Of String)
        Dim Liste As New List(Of String)

        von = von.Trim
        bis = bis.Trim

        If IsNumeric(von) AndAlso IsNumeric(bis) Then
            If von = bis Then
                Liste.Add(von)
            Else
                ' Points are turned into commas before CDec, and commas back into points after
                ' ToString, so results always carry a point separator.
                Dim dec_von As Decimal = CDec(von.Replace(".", ","))
                Dim dec_bis As Decimal = CDec(bis.Replace(".", ","))
                ' Reversed bounds are swapped, so von "10", bis "7" gives 7, 8, 9, 10.
                If dec_von > dec_bis Then
                    Dim h As Decimal = dec_bis
                    dec_bis = dec_von
                    dec_von = h
                End If
                If nur_mit_im_Projekt_vorhandenen_Punkten Then
                    ' In project mode, every point in Punkte is tested against the closed
                    ' interval, including non-integer numbers. Results follow Punkte order, not
                    ' numeric order.
                    For i As Integer = 0 To Punkte.Count - 1
                        With Punkte(i)
                            If .Punktnummer_Decimal >= dec_von AndAlso .Punktnummer_Decimal <= dec_bis Then
                                Liste.Add(.Punktnummer)
                            End If
                        End With
                    Next
                Else
                    If Not ist_Integer_Liste Then
                        If mögliche_Werte Is Nothing Then
                            ' Steps by 1 from dec_von, so the fraction is kept: 1.5 to 3 yields
                            ' "1.5" and "2.5", and 3.5 is past the end.
                            For i As Decimal = dec_von To dec_bis
                                Liste.Add(i.ToString.Replace(",", "."))
                            Next
                        Else
                            For i As Decimal = dec_von To dec_bis
                                Dim pt As String = i.ToString.Replace(",", ".")
                                If mögliche_Werte.Contains(pt) Then
                                    Liste.Add(pt)
                                End If
                            Next
                        End If
                    Else
                        ' Both bounds are floored before counting, so 2.7 to 5.2 yields 2, 3, 4,
                        ' 5.
                        Dim I_von As Integer = Math.Floor(dec_von)
                        Dim I_bis As Integer = Math.Floor(dec_bis)
                        If mögliche_Werte Is Nothing Then
                            For i As Integer = I_von To I_bis
                                Liste.Add(i.ToString)
                            Next
                        Else
                            Dim liste_Ints As New List(Of Integer)
                            For i As Integer = 0 To mögliche_Werte.Count - 1
                                ' Entries of mögliche_Werte that cannot be converted to Integer
                                ' are skipped by the empty Catch rather than aborting the whole
                                ' list.
                                Try
                                    liste_Ints.Add(mögliche_Werte(i))
                                Catch ex As Exception
                                End Try
                            Next
                            For i As Integer = I_von To I_bis
                                If liste_Ints.Contains(i) Then
                                    Liste.Add(i.ToString)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        ElseIf IsNumeric(von) Then
            Liste.Add(von)
        ElseIf IsNumeric(bis) Then
            Liste.Add(bis)
        End If

        Return Liste
    End Function

    ''' <summary>
    ''' Maps the enum to a file in the wav subfolder of ParameterPfad. Unknown values and missing
    ''' files produce no sound and no error. Playback runs on a thread-pool thread, so the caller is
    ''' not blocked while the sound plays.
    ''' </summary>
    Public Shared Sub Sound_abspielen(ByVal Sound As Midevo_Sound)

        Dim strSound As String = Nothing

        Try
            Select Case Sound
                Case Midevo_Sound.Messung_läuft
                    strSound = Path.Combine(ParameterPfad, "wav\Messung laeuft.wav")
                Case Midevo_Sound.Messung_beendet
                    strSound = Path.Combine(ParameterPfad, "wav\Messung beendet.wav")
                Case Midevo_Sound.Messung_gespeichert
                    strSound = Path.Combine(ParameterPfad, "wav\Messung gespeichert.wav")
                Case Midevo_Sound.Messung_läuft_kurz
                    strSound = Path.Combine(ParameterPfad, "wav\beep-7.wav")
                Case Midevo_Sound.Messung_beendet_kurz
                    strSound = Path.Combine(ParameterPfad, "wav\beep-8.wav")
                Case Midevo_Sound.Tastenton
                    strSound = Path.Combine(ParameterPfad, "wav\Taste.wav")
                Case Else
                    Exit Sub
            End Select

            If strSound IsNot Nothing AndAlso File.Exists(strSound) Then
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Sound_abspielen_Thread, strSound)
            End If
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                ' Thread aborts are not logged; other errors are logged with the path that was
                ' built.
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Abspielen einer WAV-Datei!" & If(strSound = "wav\", "", " (Datei: '" & strSound & "')"), False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' PlaySync is used on the worker thread so that the Using block disposes the SoundPlayer only
    ''' after the sound has finished. LoadTimeout limits loading to 2000 ms.
    ''' </summary>
    Private Shared Sub Sound_abspielen_Thread(ByVal arg As Object)
        Try
            Using simpleSound As System.Media.SoundPlayer = New System.Media.SoundPlayer
                simpleSound.LoadTimeout = 2000
                simpleSound.SoundLocation = CStr(arg)
                simpleSound.PlaySync()
            End Using
        Catch ex As Exception
            ' With a debugger attached, execution stops here before the failure is logged.
            If Debugger.IsAttached Then Debugger.Break()
            Fehler_Log_Datei_schreiben(ex, "Sound konnte nicht abgespielt werden!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message that matches the missing item and always returns False. When LST_bzw_HST
    ''' is Nothing, the text refers to the current LST or HST; otherwise it names the given status.
    ''' </summary>
    Public Shared Function Abfrage_Punktdaten_jetzt_eingeben(ByVal PNR As String, ByVal was_fehlt As Abfrage_Punktdaten_Art, Optional ByVal LST_bzw_HST As String = Nothing) As Boolean

        Select Case was_fehlt
            Case Abfrage_Punktdaten_Art.Punkt
                Messagebox_mit_Standardbuttons_anzeigen("Punkt " & PNR & " nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Case Abfrage_Punktdaten_Art.Lage
                Dim lagstr_LST As String = If(LST_bzw_HST Is Nothing, "im aktuellen LST", "in LST " & LST_bzw_HST)
                Messagebox_mit_Standardbuttons_anzeigen("Keine Lage " & lagstr_LST & " zu Punkt " & PNR & " vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Case Abfrage_Punktdaten_Art.Höhe
                Dim lagstr_HST As String = If(LST_bzw_HST Is Nothing, "im aktuellen HST", "in HST " & LST_bzw_HST)
                Messagebox_mit_Standardbuttons_anzeigen("Keine Höhe " & lagstr_HST & " zu Punkt " & PNR & " vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Uses shorter wording as numbers grow longer, presumably to fit the button: 1234 of 2000
    ''' gives "Pkt 1234 / 2000", 150 of 300 gives "Pkt 150 von 300", and 12 of 30 gives "Punkt 12
    ''' von 30".
    ''' </summary>
    Public Shared Function Neupunktposition_Buttontext(ByVal Position As Integer, ByVal Maximum As Integer) As String
        If Position >= 1000 Then
            Return "Pkt " & Position & " / " & Maximum
        ElseIf Position >= 100 Then
            Return "Pkt " & Position & " von " & Maximum
        Else
            Return "Punkt " & Position & " von " & Maximum
        End If
    End Function

    Public Shared Sub Differenzen(ByVal PNR As String, ByVal DY As Double, ByVal DX As Double, ByVal DZ As Double, Optional ByVal DZ_anzeigen As Boolean = True)
        ' Nothing is shown when all displayed differences are zero. DZ counts only if DZ_anzeigen
        ' is set, so DZ alone does not open the box when it is hidden.
        If DX <> 0 OrElse DY <> 0 OrElse (DZ <> 0 AndAlso DZ_anzeigen) Then
            ' S is the horizontal distance sqrt(DY² + DX²) divided by QStr. For DY 0.003 and DX
            ' 0.004, the root is 0.005 before the division.
            Dim Dt As Double = (Math.Sqrt(DY * DY + DX * DX)) / Global.NorbeTia.Formeln.Rechenparameter.QStr
            Messagebox_mit_Standardbuttons_anzeigen("Differenzen zu PNR " & PNR & Environment.NewLine & Environment.NewLine & "ΔY: " & DY.ToString("0.000") & Environment.NewLine & "ΔX: " & DX.ToString("0.000") & Environment.NewLine & (If(DZ_anzeigen, "ΔZ: " & DZ.ToString("0.000") & Environment.NewLine, "")) & Environment.NewLine & " S: " & Dt.ToString("0.000"), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the step's Ist_Altpunkt value is still empty, so an existing classification
    ''' is never overwritten. A Lage returned by the helper sets the flag to False, no Lage sets it
    ''' to True, and an unknown PNR sets it to False. The step is saved in every case where the flag
    ''' was set.
    ''' </summary>
    Public Shared Sub Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(ByRef Schritt As Berechnungsschritt, ByVal Eigenschaft_PNR As Berechnungsschritt.mögliche_Eigenschaften, ByVal Eigenschaft_Ist_Altpunkt As Berechnungsschritt.mögliche_Eigenschaften)
        If Schritt.hole_Wert(Eigenschaft_Ist_Altpunkt) = "" Then
            Dim ID As Integer = -1
            Dim myPunkt As Punkt = Ermittle_Punkt_zu_PNR(Schritt.hole_Wert(Eigenschaft_PNR), ID)
            If myPunkt IsNot Nothing Then
                Dim Nl As Lage = Nothing
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(myPunkt, Nl, Nothing, "", "", False, True, False)
                If Nl IsNot Nothing Then
                    Schritt.setze_Wert(Eigenschaft_Ist_Altpunkt, False)
                Else
                    Schritt.setze_Wert(Eigenschaft_Ist_Altpunkt, True)
                End If
            Else
                Schritt.setze_Wert(Eigenschaft_Ist_Altpunkt, False)
            End If
            Schritt.Speichern(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A name that exists on disk, or that already contains two underscores exactly five characters
    ''' apart, is returned unchanged.
    ''' </summary>
    Public Shared Function ermittle_Alrinor_XCF_Dateinamen(ByVal Dateiname_einfach As String) As String
        Dateiname_einfach = Dateiname_einfach.Trim
        If File.Exists(Dateiname_einfach) Then Return Dateiname_einfach

        If Dateiname_einfach.Contains("_") Then
            Dim first_us As Integer = Dateiname_einfach.IndexOf("_")
            Dim second_us As Integer = Dateiname_einfach.IndexOf("_", first_us + 1)
            ' This matches the four-character station field written below, e.g. "Messung_0007_…".
            If first_us > 0 AndAlso second_us > 0 AndAlso second_us - first_us = 5 Then
                Return Dateiname_einfach
            End If
        End If

        Dim Rückgabe As String

        Try

            ' The station name comes from the registry. It is cut to its last four characters or
            ' left-padded with zeros, so "7" becomes "0007" and an empty value becomes "0000".
            Dim punktname As String = RegRead_LocalMachine("Ident", "Name", "")
            If punktname.Length > 4 Then
                punktname = punktname.Substring(punktname.Length - 4)
            ElseIf punktname.Length > 0 Then
                punktname = punktname.PadLeft(4, "0"c)
            Else
                punktname = "0000"
            End If

            ' Only a dot after the first character counts as an extension to strip. "Messung.txt"
            ' becomes "Messung_" and ".abc" becomes ".abc_".
            If Dateiname_einfach.LastIndexOf(".") > 0 Then
                Rückgabe = Dateiname_einfach.Substring(0, Dateiname_einfach.LastIndexOf(".")) & "_"
            Else
                Rückgabe = Dateiname_einfach & "_"
            End If
            Rückgabe = Rückgabe & punktname & "_"

            ' The final name has the form base_station_MMdd_HHmmss.XCF, using local time.
            Rückgabe = Rückgabe & Now.ToString("MMdd") & "_"

            Rückgabe = Rückgabe & Now.ToString("HHmmss")

            Rückgabe = Rückgabe & ".XCF"

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Vervollständigung des Dateinamens (Eingangswert: '" & Dateiname_einfach & "')")
            ' On failure, the trimmed input is returned so the caller still gets a usable name.
            Return Dateiname_einfach
        End Try

        Return Rückgabe

    End Function

    ''' <summary>
    ''' The setter writes one of six fixed levels to the default wave-out device through
    ''' waveOutSetVolume. Each value repeats the same 16-bit level in both halves, which that API
    ''' reads as the left and right channels.
    ''' </summary>
    Public Shared Property Lautstärke_WAV As Lautstärke_Stufen
        Set(ByVal value As Lautstärke_Stufen)
            Dim Value64 As Int64

            Select Case value
                Case Lautstärke_Stufen.Aus
                    Value64 = &H0
                Case Lautstärke_Stufen.Sehr_Leise
                    Value64 = &H33333333
                Case Lautstärke_Stufen.Leise
                    Value64 = &H66666666
                Case Lautstärke_Stufen.Standard
                    Value64 = &H99999999
                Case Lautstärke_Stufen.Laut
                    Value64 = &HCCCCCCCC
                Case Lautstärke_Stufen.Sehr_Laut
                    Value64 = &HFFFFFFFF
            End Select

            NativeMethods.waveOutSetVolume(System.IntPtr.Zero, CInt(Value64))
        End Set

        Get
            Dim Value64 As Int64
            Dim iValue As Integer = Value64
            ' The device level is read back into iValue and widened to Int64 for the comparison
            ' below.
            NativeMethods.waveOutGetVolume(System.IntPtr.Zero, iValue)
            Value64 = iValue
            ' Only exact matches with the six stored levels are recognised; any level set
            ' elsewhere reads back as Aus.
            Select Case Value64
                Case &H0
                    Return Lautstärke_Stufen.Aus
                Case &H33333333
                    Return Lautstärke_Stufen.Sehr_Leise
                Case &H66666666
                    Return Lautstärke_Stufen.Leise
                Case &H99999999
                    Return Lautstärke_Stufen.Standard
                Case &HCCCCCCCC
                    Return Lautstärke_Stufen.Laut
                Case &HFFFFFFFF
                    Return Lautstärke_Stufen.Sehr_Laut
                Case Else
                    Return Lautstärke_Stufen.Aus
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Adds a numeric offset to the PNR. An explicit Zuschlag_fest takes precedence over the INI
    ''' value, and "0" or empty returns the PNR unchanged. For example, "1000" plus "500" gives
    ''' "1500".
    ''' </summary>
    Public Shared Function PNR_Absteckungszuschlag_anbringen(ByVal PNR As String, Optional ByVal Zuschlag_fest As String = "") As String
        Dim Zuschlag As String = Zuschlag_fest
        Try
            If Zuschlag = "" Then Zuschlag = GEOINT_INI.INI_Wert_lesen(Absteckung_PNR_Zuschlag).Trim
            If Zuschlag = "0" OrElse Zuschlag = "" Then Return PNR
            Dim PNR_Dec As Decimal = Convert.ToDecimal(PNR.Replace(".", ","))
            Dim Zuschlag_Dec As Decimal = Convert.ToDecimal(Zuschlag.Replace(".", ","))
            Dim SumDec As Decimal = PNR_Dec + Zuschlag_Dec

            ' Checks run in order and only the first failure is reported. These are: length over
            ' 18, negative, zero, and non-numeric. Any failure or exception returns the original
            ' PNR.
            Dim Sum As String = SumDec.ToString.Replace(",", ".")
            Dim strFehler As String = ""
            If Sum.Length > 18 Then strFehler = "Der eingestellte PNR-Zuschlag kann nicht angebracht werden, da die PNR zu lang wird (> 18 Zeichen)."
            If strFehler = "" AndAlso Sum.IndexOf("-") >= 0 Then strFehler = "Der eingestellte PNR-Zuschlag kann nicht angebracht werden, da eine negative PNR entsteht."
            If strFehler = "" AndAlso Sum = "0" Then strFehler = "Der eingestellte PNR-Zuschlag kann nicht angebracht werden, da PNR 0 entsteht."
            If strFehler = "" AndAlso Not IsNumeric(Sum) Then strFehler = "Der eingestellte PNR-Zuschlag kann nicht angebracht werden, da eine nicht numerische PNR entsteht."
            If strFehler <> "" Then
                Messagebox_mit_Standardbuttons_anzeigen(strFehler & Environment.NewLine & Environment.NewLine & _
                                                        "Ausgangs-PNR: " & PNR & " / Zuschlag: " & Zuschlag & Environment.NewLine & Environment.NewLine & _
                                                        "Die PNR wird unverändert übernommen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return PNR
            End If

            Return Sum
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Anbringen des PNR-Absteckungszuschlags! Die PNR wird unverändert übernommen." & Environment.NewLine & _
                             "Ausgangs-PNR: " & PNR & " / Zuschlag: " & Zuschlag)
            Return PNR
        End Try
    End Function

    ''' <summary>
    ''' From the existing point, this keeps every Lage whose status differs from Neu_LST, and those
    ''' with the same status only if they are Alt. Höhen follow the same rule with Neu_HST. Non-Alt
    ''' entries in the new status are therefore dropped so they can be replaced. A Nothing source
    ''' adds nothing.
    ''' </summary>
    Public Shared Sub Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(ByVal vorhandener_Punkt As Punkt, ByRef Neuer_MIDEVO_Punkt As Punkt, ByVal Neu_LST As String, ByVal Neu_HST As String)
        If vorhandener_Punkt IsNot Nothing Then
            For i As Integer = 0 To vorhandener_Punkt.Lagen.Count - 1
                If vorhandener_Punkt.Lagen(i).Lagestatus <> Neu_LST Then
                    Neuer_MIDEVO_Punkt.Lagen.Add(vorhandener_Punkt.Lagen(i))
                ElseIf vorhandener_Punkt.Lagen(i).ist_Alt_Lage Then
                    Neuer_MIDEVO_Punkt.Lagen.Add(vorhandener_Punkt.Lagen(i))
                End If
            Next
            For i As Integer = 0 To vorhandener_Punkt.Höhen.Count - 1
                If vorhandener_Punkt.Höhen(i).Höhenstatus <> Neu_HST Then
                    Neuer_MIDEVO_Punkt.Höhen.Add(vorhandener_Punkt.Höhen(i))
                ElseIf vorhandener_Punkt.Höhen(i).ist_Alt_Höhe Then
                    Neuer_MIDEVO_Punkt.Höhen.Add(vorhandener_Punkt.Höhen(i))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when averaging was considered: the point exists, has an ALT Lage, and that Lage
    ''' did not arise in the same calculation step (an ID of 0 counts as no step). It returns False
    ''' otherwise, and the ByRef coordinates are then left untouched.
    ''' </summary>
    Public Shared Function Mittelung_prüfen(ByVal PNR As String, ByVal Neupunkt_BerechnungsschrittID As Integer, ByRef Neu_Y As Double, ByRef Neu_X As Double, ByRef Neu_Z As Double, _
                                            Optional ByVal Mittelungsdialog_ggf_anzeigen As Boolean = True, Optional ByRef Alt_wurde_Ignoriert As Boolean = False, Optional ByRef Neu_wurde_ignoriert As Boolean = False) As Boolean
        Dim myPunkt As Punkt = Ermittle_Punkt_zu_PNR(PNR, -1)
        If myPunkt IsNot Nothing Then
            Dim ALT_Lage As Lage = Nothing
            Dim ALT_Höhe As Höhe = Nothing
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(myPunkt, ALT_Lage, ALT_Höhe, "", "", False, True, True)
            If ALT_Lage IsNot Nothing Then
                If Neupunkt_BerechnungsschrittID = 0 OrElse ALT_Lage.entstanden_bei_BerechnungsschrittID <> Neupunkt_BerechnungsschrittID Then

                    Dim NEU_Lage As New Lage
                    NEU_Lage.X = Neu_X
                    NEU_Lage.Y = Neu_Y
                    Dim NEU_Höhe As Höhe = Nothing
                    ' A Z of 0 is treated as having no height, so the NEU entry in the height list
                    ' stays Nothing.
                    If Neu_Z <> 0 Then
                        NEU_Höhe = New Höhe
                        NEU_Höhe.ci = Neu_Z
                    End If

                    Dim myLagen As New List(Of Lage)
                    Dim myHöhen As New List(Of Höhe)
                    myLagen.Add(ALT_Lage)
                    myHöhen.Add(ALT_Höhe)
                    myLagen.Add(NEU_Lage)
                    myHöhen.Add(NEU_Höhe)

                    ' The shared form is disposed if necessary and recreated when it is Nothing,
                    ' so each call starts from freshly initialised values.
                    Form_Dispose_x86(myfrmMittelung)
                    If myfrmMittelung Is Nothing Then myfrmMittelung = New frmMittelung
                    myfrmMittelung.Initialisiere_Werte(PNR, myLagen, myHöhen)
                    ' If the ALT Lage does not come from a calculation step and the fns-processed
                    ' new coordinates already equal the computed means, nothing is adopted and the
                    ' ignore flags stay untouched.
                    If ALT_Lage.entstanden_bei_BerechnungsschrittID = 0 AndAlso Global.NorbeTia.Basis.Funktionen.fns(Neu_Y) = myfrmMittelung.Mittel_Y AndAlso
                            Global.NorbeTia.Basis.Funktionen.fns(Neu_X) = myfrmMittelung.Mittel_X AndAlso Global.NorbeTia.Basis.Funktionen.fns(Neu_Z) = myfrmMittelung.Mittel_Z Then
                    Else
                        ' Without the dialog, the means computed by Initialisiere_Werte are still
                        ' written back to the caller's coordinates.
                        If Mittelungsdialog_ggf_anzeigen Then myfrmMittelung.ShowDialog()
                        Neu_X = myfrmMittelung.Mittel_X
                        Neu_Y = myfrmMittelung.Mittel_Y
                        Neu_Z = myfrmMittelung.Mittel_Z
                        Alt_wurde_Ignoriert = myfrmMittelung.ALT_wurde_ignoriert
                        Neu_wurde_ignoriert = myfrmMittelung.NEU_wurde_ignoriert
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sorts by numeric point number. For duplicate numbers, a single forward pass swaps a point
    ''' whose first Lage is Alt in front of its predecessor. This expects every compared point to
    ''' have at least one Lage, and it only handles neighbouring pairs.
    ''' </summary>
    Public Shared Sub Punktliste_sortieren(ByRef Punkte As List(Of Punkt), Optional ByVal ALT_vor_NEU_Punkt_prüfen As Boolean = False)
        ' List.Sort is not stable, so the order of equal numbers before the swap pass is not
        ' defined.
        Punkte.Sort(Function(p1, P2) p1.Punktnummer_Decimal.CompareTo(P2.Punktnummer_Decimal))
        If ALT_vor_NEU_Punkt_prüfen AndAlso Punkte.Count > 1 Then
            For i As Integer = 1 To Punkte.Count - 1
                If Punkte(i).Punktnummer_Decimal = Punkte(i - 1).Punktnummer_Decimal AndAlso _
                        Punkte(i).Lagen(0).ist_Alt_Lage Then
                    ' The Alt point is moved as a Kopie, while the predecessor object itself moves
                    ' up one position.
                    Dim myPunkt As Punkt = Punkte(i).Kopie
                    Punkte(i) = Punkte(i - 1)
                    Punkte(i - 1) = myPunkt
                End If
            Next
        End If
    End Sub

End Class
