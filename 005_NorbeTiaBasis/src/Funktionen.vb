Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>Wiederverwendbare Funktionen, Events und Hilfsmethoden unter Windows Mobile</summary>
Public Class Funktionen

#Region "Events"


    ''' <summary>Bluetooth-Geräte durchsuchen und Auswahl-Dialog anzeigen</summary>
    Public Shared Event EventBluetooth_Geräte_Auswahldialog(ByRef dlgResult As DialogResult)

    ''' <summary>Waitcursor</summary>
    Public Shared Event EventCursor_Waitcursor()

    ''' <summary>Standardcursor</summary>
    Public Shared Event EventCursor_Default()

    ''' <summary>Versionsnummer auslesen</summary>
    Public Shared Event EventGetVersionsnummer(ByRef Versionsnummer As String)

    ''' <summary>Versionsabhängige Features (Prüfung, ob eine Grundlizenz für IXRITRA's oder
    ''' TELLARA's NorbeTia vorhanden ist)</summary>
    Public Shared Event EventistIXRITRALizenz(ByRef istIXRITRALizenz As Boolean)

    ''' <summary>Fehlerdialog anzeigen</summary>
    ''' <param name="ex">Exception</param>
    ''' <param name="InfoText">Zusätzlich auszugebender Infotext (optional)</param>
    Public Shared Event EventFehlerdialog(ByVal ex As System.Exception, ByVal InfoText As String)

    ''' <summary>Messagebox mit Standardbuttons anzeigen</summary>
    ''' <param name="text">Text, der in der Messagebox angezeigt werden soll</param>
    ''' <param name="buttons">Buttontyp</param>
    ''' <param name="defaultButton">Default-Button</param>
    ''' <param name="Icon">Icon</param>
    ''' <param name="CancelButton">Default-Cancel-Button</param>
    ''' <param name="ret">Return-Wert</param>
    Public Shared Event EventMessagebox(ByVal text As String, _
        ByVal buttons As MessageBoxButtons, ByVal defaultButton As _
        MessageBoxDefaultButton, ByVal Icon As MessageBoxIcon, _
        ByVal CancelButton As MessageBoxDefaultButton, ByRef ret As MsgBoxResult)

    ''' <summary>Messagebox mit Auswahlliste anzeigen</summary>
    ''' <param name="text">Text, der in der Messagebox angezeigt werden soll</param>
    ''' <param name="items">Array mit Einträgen der Auswahlliste</param>
    ''' <param name="ret">Return-Wert</param>
    Public Shared Event EventMessagebox_mit_Auswahlliste_anzeigen(ByVal text As String, _
        ByVal DefaultItem As Integer, ByVal Items As String(), ByVal CancelItem As Integer, _
        ByRef ret As Integer)

    ''' <summary>handelt das Ausgeben von Fehlermeldungen, sowie das Rücksetzen der Fehler-
    ''' meldungen nach dem Verlassen einer Eingabebox/Form (z.B. durch eine OK-Betätigung) ab.</summary>
    Public Shared Event EventFehlerlogDateiSchreiben( _
      ByVal ex_Log As System.Exception, _
      ByVal InfoText As String, _
      ByVal Fehler_Messagebox_wurde_angezeigt As Boolean)

    ''' <summary>
    ''' ByRef lets a handler assign a different form to the caller's variable.
    ''' </summary>
    Public Shared Event EventWarteDialogAnzeigen( _
        ByRef Parentform As System.Windows.Forms.Form, _
        ByVal Anzahl_Schritte As Integer, _
        ByVal Text_Überschrift As String, _
        ByVal Text_Info As String, _
        ByVal Marquee As Boolean, _
        ByVal Abbruch_möglich As Boolean)

    Public Shared Event EventWarteDialogPerformStep(ByVal Add As Integer)
    Public Shared Event EventWarteDialogPerformStepMitInfoText(ByVal InfoText As String)
    ''' <summary>
    ''' The handler reports cancellation through the ByRef flag.
    ''' </summary>
    Public Shared Event EventWarteDialogAbgebrochenPrüfen(ByRef abgebrochen As Boolean)
    Public Shared Event EventWarteDialogSchließen()
    Public Shared Event EventHinweisMitTimeoutAnzeigen( _
        ByVal Hinweis As String, _
        ByVal Timeout_in_ms As Integer, _
        ByVal Icon As Funktionen.eHinweisMitTimeout_Icon, _
        ByVal Abbruch_möglich As Boolean, _
        ByVal NonBlocking As Boolean)

    Public Shared Event EventHinweis_mit_Timeout_schließen()

    ''' <summary>
    ''' Statusmeldungen anzeigen
    ''' </summary>
    Public Shared Event EventStatusMeldung(ByVal txt As String)

    Public Shared Event EventInit_Verbindungstest_GPS()
    Public Shared Event EventLog_Verbindungstest_GPS(ByVal Text As String, ByVal als_Fehler_markieren As Boolean)
    Public Shared Event EventLog_Verbindungstest_anzeigen_GPS()


#End Region


#Region "Weitere Klassenattribute"

    ''' <summary>
    ''' Nothing means the host has not been asked yet.
    ''' </summary>
    Private Shared _istIXRITRALizenz As Boolean?

#End Region

#Region "Funktionen"

#Region "Funktionen.Dialoge"

    ''' <summary>Bluetooth-Geräte durchsuchen und Auswahl-Dialog anzeigen</summary>
    Public Shared Function Bluetooth_Geräte_Auswahldialog() As DialogResult
        ' With no handler attached, the ByRef value is never set, so DialogResult.None comes back.
        Dim dlgResult As DialogResult
        RaiseEvent EventBluetooth_Geräte_Auswahldialog(dlgResult)
        Return dlgResult

    End Function

    ''' <summary>Waitcursor anzeigen</summary>
    Public Shared Sub Cursor_Waitcursor()
        RaiseEvent EventCursor_Waitcursor()
    End Sub

    ''' <summary>Standardcursor anzeigen</summary>
    Public Shared Sub Cursor_Default()
        RaiseEvent EventCursor_Default()
    End Sub

    ''' <summary>Versionsnummer auslesen</summary>
    Public Shared Sub GetVersionsnummer(ByRef Versionsnummer As String)
        ' With no handler attached, Versionsnummer keeps the caller's value.
        RaiseEvent EventGetVersionsnummer(Versionsnummer)

    End Sub

    ''' <summary>Versionsabhängige Features (Prüfung, ob eine Grundlizenz für IXRITRA's oder
    ''' TELLARA's NorbeTia vorhanden ist)</summary>
    Public Shared Function istIXRITRALizenz() As Boolean
        ' The first answer from the event handler is cached for the rest of the process. If no
        ' handler is attached at that moment, False is cached and later handlers are never asked.
        If _istIXRITRALizenz Is Nothing Then
            Dim blnRet As Boolean
            RaiseEvent EventistIXRITRALizenz(blnRet)
            _istIXRITRALizenz = blnRet
        End If
        Return _istIXRITRALizenz

    End Function

    ''' <summary>Fehlerdialog anzeigen</summary>
    ''' <param name="ex">Exception</param>
    ''' <param name="InfoText">Zusätzlich auszugebender Infotext (optional)</param>
    Public Shared Sub Fehlerdialog(ByVal ex As System.Exception, Optional ByVal InfoText As String = "")
        RaiseEvent EventFehlerdialog(ex, InfoText)

    End Sub

    ''' <summary>Messagebox mit Standardbuttons anzeigen</summary>
    ''' <param name="text">Text, der in der Messagebox angezeigt werden soll</param>
    ''' <param name="buttons">Buttontyp</param>
    ''' <param name="defaultButton">Default-Button</param>
    ''' <param name="Icon">Icon</param>
    ''' <param name="CancelButton">Default-Cancel-Button</param>
    ''' <returns>Return-Wert</returns>
    Public Shared Function Messagebox_mit_Standardbuttons_anzeigen( _
        ByVal text As String, _
        Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
        Optional ByVal defaultButton As MessageBoxDefaultButton = _
        MessageBoxDefaultButton.Button1, _
        Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None, _
        Optional ByVal CancelButton As MessageBoxDefaultButton = _
        MessageBoxDefaultButton.Button3) As MsgBoxResult

        ' With no handler attached, 0 comes back, which is not a MsgBoxResult member.
        Dim ret As MsgBoxResult
        RaiseEvent EventMessagebox(text, buttons, defaultButton, Icon, CancelButton, ret)
        Return ret

    End Function

    ''' <summary>Messagebox mit Auswahlliste anzeigen</summary>
    ''' <param name="text">Text, der in der Messagebox angezeigt werden soll</param>
    ''' <param name="Items">Array mit Einträgen der Auswahlliste</param>
    ''' <returns>Return-Wert</returns>
    Public Shared Function Messagebox_mit_Auswahlliste_anzeigen(ByVal text As String, _
            ByVal DefaultItem As Integer, ByVal Items As String(), _
            Optional ByVal CancelItem As Integer = -1) As Integer

        Dim ret As Integer
        ' With no handler attached, the result is 0.
        RaiseEvent EventMessagebox_mit_Auswahlliste_anzeigen(text, DefaultItem, Items, CancelItem, ret)
        Return ret

    End Function

#End Region

#Region "Funktionen.Länge"

    Public Shared Sub Fehler_Log_Datei_schreiben(ByVal ex_Log As System.Exception, _
                                                 Optional ByVal InfoText As String = "", _
                                                 Optional ByVal Fehler_Messagebox_wurde_angezeigt As Boolean = False)
        ' This only raises the event, so nothing is written unless the host handles it.
        RaiseEvent EventFehlerlogDateiSchreiben(ex_Log, InfoText, Fehler_Messagebox_wurde_angezeigt)
    End Sub


    ''' <summary>Gradmaß in Bogenmaß umwandeln</summary>
    ''' <param name="Gradmaß">Gradmaß</param>
    ''' <returns>Bogenmaß</returns>
    Public Shared Function Gradmaß_zu_Bogenmaß(ByVal Gradmaß As Double) As Double

        ' A full circle is 400 gon here, so one radian is 400 / (2π) ≈ 63.662. Example: 100 gon
        ' gives π/2 ≈ 1.5708.
        Return Gradmaß / Konstanten.rho

    End Function

    ''' <summary>Bogenmaß in Gradmaß umwandeln</summary>
    ''' <param name="Bogenmaß">Bogenmaß</param>
    ''' <returns>Gradmaß</returns>
    Public Shared Function Bogenmaß_zu_Gradmaß(ByVal Bogenmaß As Double) As Double

        ' This is the inverse of the conversion above: π radians give 200.
        Return Bogenmaß * Konstanten.rho

    End Function


    ''' <summary>Standartwerte für die Strecke (3 Nkstellen)</summary>
    ''' <param name="s">Strecke</param>
    Public Shared Function fns(ByVal s As Double) As Double

        ' Distances are rounded to 3 decimals, half to even, through Runden.
        Return Funktionen.Runden(s, 3)

    End Function

    ''' <summary>Standartwerte für den Richtungswinkel (4 Nkstellen)</summary>
    ''' <param name="r">Richtungswinkel</param>
    Public Shared Function fnr(ByVal r As Double) As Double

        ' Bearings are rounded to 4 decimals, half to even, through Runden.
        Return Funktionen.Runden(r, 4)

    End Function

    ''' <summary>Runden eines Wertes (double) auf eine beliebige Nachkommastelle (MC sicher)</summary>
    ''' <param name="Wert">Auf- bzw. Abzurundender Wert</param>
    ''' <param name="NKStellen">Anzahl der Nachkommastellen (Default: 0)</param>
    ''' <returns>Gerundeter Wert</returns>
    Public Shared Function Runden(ByVal Wert As Double, _
                                  Optional ByVal NKStellen As Integer = 0) As Double

        ' Bei Infinity- oder NaN-Werten keine Konvertierung in decimal-Typ möglich.
        If Double.IsNaN(Wert) OrElse Double.IsInfinity(Wert) Then Return Wert

        ' Values above about 7.9E28 make the constructor throw OverflowException, and a digit
        ' count outside 0 to 28 makes Decimal.Round throw. Both cases end in the Math.Round
        ' fallback.
        Try

            ' The Decimal constructor keeps about 15 significant digits. So 2.675, stored in
            ' binary slightly below that value, becomes exactly 2.675 and rounds to 2.68, where
            ' Math.Round on the Double yields 2.67.
            Dim d As New Decimal(Wert)
            ' Decimal.Round rounds midpoints to even: Runden(2.5) is 2 and Runden(0.125, 2) is
            ' 0.12. Midpoints that must round up go through RoundAwayFromZero.
            Return Convert.ToDouble(Decimal.Round(d, NKStellen))

        Catch ex As Exception

            ' Fallback
            Return Math.Round(Wert, NKStellen)

        End Try

    End Function

    ''' <summary>Umwandeln eines Strings in ein Byte-Array</summary>
    ''' <param name="hexString">Decimalwert eines Basis-16-Formats (0,...,F)</param>
    ''' <returns>Byte-Array</returns>
    Public Shared Function ConvertHexStringToByteArray(ByVal hexString As String) As Byte()

        ' Spaces and every "0x" are removed first, so "0x1A 0x2B" and "1A2B" both give the bytes
        ' 26 and 43.
        hexString = hexString.Replace(" ", "").Replace("0x", "")

        ' Each byte needs two digits, so an odd count throws ArgumentException. A non-hex digit
        ' throws FormatException later.
        If hexString.Length Mod 2 <> 0 Then
            Throw New ArgumentException("The binary key cannot have an odd number of digits: " & hexString)
        End If

        Dim data As Byte() = New Byte(hexString.Length \ 2 - 1) {}
        For index As Integer = 0 To data.Length - 1
            Dim byteValue As String = hexString.Substring(index * 2, 2)
            data(index) = Byte.Parse(byteValue, Globalization.NumberStyles.HexNumber, _
                Globalization.CultureInfo.InvariantCulture)
        Next

        Return data

    End Function

    ''' <summary>Umwandeln in Basis 16 (Strings) in ein Byte</summary>
    ''' <param name="Hex">Basis 16 (Decimal)</param>
    ''' <returns>Byte</returns>
    Public Shared Function ConvertHexStringToByte(ByVal Hex As String) As Byte

        ' A single digit is padded, so "F" becomes "0F", which is 15. A value above FF throws
        ' OverflowException.
        Hex = Hex.Replace("0x", "").PadLeft(2, "0"c)
        Return Byte.Parse(Hex, Globalization.NumberStyles.HexNumber, _
            Globalization.CultureInfo.InvariantCulture)

    End Function


    ''' <summary>Generiert einen String aus variabler Anzahl an Zeichen</summary>
    ''' <param name="Zeichen">Zeichen</param>
    ''' <param name="Anzahl">Anzahl der gewünschten Zeichen</param>
    ''' <returns>Aus x-Anzahl bestehender String mit gewünschten Zeichen</returns>
    Public Shared Function String_anhand_Zeichen_und_Anzahl(ByVal Zeichen As String, _
            ByVal Anzahl As Integer) As String

        ' Only the first character of Zeichen is used, so ("ab", 3) gives "aaa".
        Return New String(CChar(Zeichen), Anzahl)

    End Function

    ''' <summary>Wartet die angegebene Zeitspanne</summary>
    ''' <param name="Zeitspanne">Zeitspanne in Sekunden</param>
    Public Shared Sub TastInk(ByVal Zeitspanne As Double)

        ' Seconds become milliseconds, so 0.25 waits 250 ms. The calling thread blocks during the
        ' wait.
        System.Threading.Thread.Sleep(CInt(Zeitspanne * 1000))

    End Sub

    ''' <summary>
    ''' Holds "1" or "0" once the check has run, and Nothing before the first check.
    ''' </summary>
    Private Shared _ist_aktuelle_SmartworX_Version_installiert As String = Nothing

    ''' <summary>Prüfung, ob eine aktuelle SmartworX-Version (ab Version 8) installiert ist</summary>
    ''' <returns>TRUE, wenn eine aktuelle Version installiert ist oder die Version nicht bestimmt werden kann</returns>
    ''' <remarks>Geprüft wird die Datei "SensorData.dll" im Ordner "Windows".</remarks>
    Public Shared Function ist_aktuelle_SmartworX_Version_installiert() As Boolean

        ' The cached answer is returned here, so the file is checked only once per process.
        If _ist_aktuelle_SmartworX_Version_installiert IsNot Nothing Then Return (_ist_aktuelle_SmartworX_Version_installiert = "1")

        Try

            Dim strSmartworXdatei As String = "\Windows\SensorData.dll"
            If File.Exists(strSmartworXdatei) Then

                Dim fvi As OpenNETCF.Diagnostics.FileVersionInfo = OpenNETCF.Diagnostics.FileVersionInfo.GetVersionInfo(strSmartworXdatei)
                ' A major file version of 8 or above counts as current.
                If fvi.FileMajorPart >= 8 Then
                    _ist_aktuelle_SmartworX_Version_installiert = "1"
                    Return True
                Else
                    _ist_aktuelle_SmartworX_Version_installiert = "0"
                    Return False
                End If

            End If

        Catch ex As Exception

            ' Debugmeldung
            If System.Diagnostics.Debugger.IsAttached = True Then System.Diagnostics.Debugger.Break()

            Fehler_Log_Datei_schreiben(ex, "Die installierte SmartworX-Version konnte nicht bestimmt werden!")
        End Try

        ' A missing file or a failed version read also counts as current, and that result is
        ' cached too.
        _ist_aktuelle_SmartworX_Version_installiert = "1"
        Return True

    End Function


    ''' <summary>Strukturierte Logdatei ausgeben (Eingabe als List(Of String) oder als String)</summary>
    ''' <param name="Dateiname">Absoluter Dateipfad (inkl. Dateiname und Erweiterung)</param>
    ''' <param name="Text">Logtext</param>
    ''' <param name="Datumsausgabe">Formatierung des Datums- bzw. Zeitstempels</param>
    Public Shared Sub Logdatei_Ausgabe(ByVal Dateiname As String, ByVal Text As List(Of String), _
                                       Optional ByVal Datumsausgabe As eLogdatei_Datumsausgabe = eLogdatei_Datumsausgabe.ohne)

        Try

            ' Append mode creates the file when it is missing. FileShare.ReadWrite lets other
            ' readers and writers keep the file open meanwhile.
            Using fs As New FileStream(Dateiname, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                ' Encoding.Default is the system ANSI code page, so characters outside it are not
                ' written faithfully.
                Using sw As New StreamWriter(fs, System.Text.Encoding.Default)
                    Dim strZeilenAnfang As String

                    For i As Integer = 0 To Text.Count - 1

                        ' Nothing entries are skipped. A list of only Nothing writes no lines but
                        ' still creates the file.
                        If Text(i) IsNot Nothing Then

                            strZeilenAnfang = String.Empty

                            Select Case Datumsausgabe

                                Case eLogdatei_Datumsausgabe.Datum_und_Uhrzeit : strZeilenAnfang = Now.ToString("dd.MM.yyyy HH:mm:ss") & ": "
                                ' The line prefix format is "dd.MM.yyyy HH:mm:ss.fff: ", with the
                                ' milliseconds padded to three digits.
                                Case eLogdatei_Datumsausgabe.Datum_und_Uhrzeit_mit_Millisekunden : strZeilenAnfang = Now.ToString("dd.MM.yyyy HH:mm:ss") & "." & Now.Millisecond.ToString.PadLeft(3, "0"c) & ": "
                                Case eLogdatei_Datumsausgabe.Datum_einmalig_nur_bei_erstem_Aufruf
                                    If _Logdateien_mit_Datum.Add(Dateiname) Then strZeilenAnfang = Now.ToString("dd.MM.yyyy HH:mm:ss") & ": "

                            End Select

                            sw.WriteLine(strZeilenAnfang & Text(i))

                        End If

                    Next
                End Using
            End Using

        Catch ex As Exception
            ' Only the first failure is reported through the error log event. After that the flag
            ' stays set for the rest of the process, and later failures for any log file are
            ' dropped silently.
            If _Logdatei_Fehler_ignorieren = False Then Fehler_Log_Datei_schreiben(ex, "Fehler bei der Logausgabe!")
            _Logdatei_Fehler_ignorieren = True
        End Try

    End Sub

    ''' <summary>Strukturierte Logdatei ausgeben (Eingabe als List(Of String) oder als String)</summary>
    ''' <param name="Dateiname">Absoluter Dateipfad (inkl. Dateiname und Erweiterung)</param>
    ''' <param name="Text">Logtext</param>
    ''' <param name="Datumsausgabe">Formatierung des Datums- bzw. Zeitstempels</param>
    Public Shared Sub Logdatei_Ausgabe(ByVal Dateiname As String, ByVal Text As String, _
                                       Optional ByVal Datumsausgabe As eLogdatei_Datumsausgabe = eLogdatei_Datumsausgabe.ohne)

        ' The single text is wrapped so that both overloads share one code path. A Nothing text
        ' writes nothing.
        Dim L As New List(Of String)
        L.Add(Text)
        Logdatei_Ausgabe(Dateiname, L, Datumsausgabe)

    End Sub

#End Region

#Region "Funktionen.String"

    ''' <summary>
    ''' This flag is shared across all log files. It is set once Logdatei_Ausgabe has failed and is
    ''' never reset.
    ''' </summary>
    Private Shared _Logdatei_Fehler_ignorieren As Boolean = False

    ''' <summary>Log files that already got their date in this process (Datum_einmalig_nur_bei_erstem_Aufruf).</summary>
    Private Shared _Logdateien_mit_Datum As New HashSet(Of String)

    ''' <summary>Konvertiert einen String in ein Byte-Array</summary>
    ''' <param name="str">String</param>
    ''' <returns>Byte-Array</returns>
    Public Shared Function StringToByteArray(ByVal str As String) As Byte()

        ' Characters outside the ANSI code page do not survive a round trip with
        ' ByteArrayToString.
        Return System.Text.Encoding.Default.GetBytes(str)

    End Function

    ''' <summary>Konvertiert ein Byte-Array in einen String</summary>
    ''' <param name="arr">Byte-Array</param>
    ''' <returns>String</returns>
    Public Shared Function ByteArrayToString(ByVal arr As Byte()) As String

        Return System.Text.Encoding.Default.GetString(arr, 0, arr.Length)

    End Function

    ''' <summary>Ist ein Bit gesetzt? (basierend auf 2^x-Wert)</summary>
    ''' <param name="Value">Status des Byte(Integer)-Werts</param>
    ''' <param name="BitPos">Position</param>
    ''' <returns>Status b.e.</returns>
    Public Shared Function IsBitSet(ByVal Value As Integer, ByVal BitPos As Integer) As Boolean

        Dim bm As Integer
        ' BitPos 0 is the lowest bit, so IsBitSet(5, 2) is True because 5 is 101 in binary.
        ' Integer shifts use only the low five bits of the count, so BitPos 32 acts like 0.
        bm = (1 << BitPos)
        Return ((Value And bm) = bm)

    End Function

    ''' <summary>Bit setzen (basierend auf 2^x-Wert)</summary>
    '''<param name="Value">Status des Byte-Werts</param>
    ''' <param name="BitPos">Position</param>
    ''' <returns>Gesetzte Stelle</returns>
    Public Shared Function SetBit(ByVal Value As Integer, ByVal BitPos As Byte) As Integer

        ' Example: SetBit(1, 3) gives 9.
        Return (Value Or 2 ^ (BitPos))

    End Function


    ''' <summary>Dateigröße anhand von Bytes ermitteln</summary>
    ''' <param name="Bytes">Bytes</param>
    ''' <returns>String mit der Dateigröße (Byte, KB, MB, GB)</returns>
    Public Shared Function Dateigröße_String_anhand_Bytes(ByVal Bytes As Long) As String

        Try

            ' The steps are powers of 1024. For example, 1536 gives "1.50 KB", or "1,50 KB" under
            ' a culture with a decimal comma. Values below 1024, including negative ones, are
            ' shown as whole bytes.
            If Bytes >= Math.Pow(1024, 3) Then
                Return (Bytes / Math.Pow(1024, 3)).ToString("#0.00") & " GB"
            ElseIf Bytes >= Math.Pow(1024, 2) Then
                Return (Bytes / Math.Pow(1024, 2)).ToString("#0.00") & " MB"
            ElseIf Bytes >= 1024 Then
                Return (Bytes / 1024).ToString("#0.00") & " KB"
            Else
                Return Fix(Bytes) & " Byte"
            End If

        Catch ex As Exception

            Return "0 Byte"

        End Try

    End Function

    ''' <summary>Einen String anhand von Trennzeichen aus einer List(Of String) erzeugen</summary>
    ''' <param name="List_Of_T">List(Of String)</param>
    ''' <param name="Trennzeichen">Gewünschtes Trennzeichen (Default: Komma)</param>
    ''' <returns>String</returns>
    Public Shared Function Generic_List_zu_String(ByVal List_Of_T As List(Of String), _
                                                  Optional ByVal Trennzeichen As String = ", ") As String

        Return String.Join(Trennzeichen, List_Of_T.ToArray)

    End Function

    ''' <summary>Einen String anhand von Trennzeichen aus einer List(Of Double) erzeugen</summary>
    ''' <param name="List_Of_T">List(Of Double)</param>
    ''' <param name="Trennzeichen">Gewünschtes Trennzeichen (Default: Komma)</param>
    ''' <returns>String</returns>
    Public Shared Function Generic_List_zu_String(ByVal List_Of_T As List(Of Double), _
                                                  Optional ByVal Trennzeichen As String = ", ") As String

        Dim ListOfString As New List(Of String)
        For Each d As Double In List_Of_T
            ' ToString follows the current culture. The decimal comma and the German NaN text "n.
            ' def." are normalised, so under a German culture [1.5, NaN] gives "1.5, NaN".
            ListOfString.Add(d.ToString.Replace("n. def.", "NaN").Replace(",", "."))
        Next

        Return Generic_List_zu_String(ListOfString, Trennzeichen)

    End Function

    ''' <summary>Ein String anhand von Trennzeichen in ein List(Of String) zerlegen</summary>
    ''' <param name="Text">String</param>
    ''' <param name="Trennzeichen">Trennzeichen</param>
    ''' <returns>List(Of String)</returns>
    Public Shared Function String_zu_Generic_List(ByVal Text As String, _
            Optional ByVal Trennzeichen As String = ",") As List(Of String)

        Dim L As New List(Of String)

        ' Nothing or whitespace-only text gives an empty list.
        If Text IsNot Nothing AndAlso Not Text.Trim = String.Empty Then

            If Trennzeichen.Length > 1 Then

                ' A multi-character separator splits on the whole string, and parts are trimmed
                ' with blank ones dropped. Example: "a;; b;;" with ";;" gives a and b.
                Dim T As String() = Split(Text, Trennzeichen)

                For j As Integer = 0 To T.Length - 1
                    If Not T(j).Trim = String.Empty Then L.Add(T(j).Trim())
                Next

            Else

                ' A single-character separator splits on that character, and only empty parts are
                ' skipped. A part made only of spaces is added as an empty string, so "a, ,b"
                ' gives a, "" and b.
                For Each s As String In Text.Split(Trennzeichen.ToCharArray)
                    If s = String.Empty Then Continue For
                    L.Add(s.Trim())
                Next

            End If

        End If

        Return L

    End Function

    ''' <summary>Serialisieren eines Objekts im XML-Format</summary>
    ''' <param name="Objekt">Objekt</param>
    ''' <param name="AbsoluterPfad">Absoluter Dateipfad, z.B."C:\Vermessung\vermessung.xml"</param>
    ''' <returns>TRUE, wenn erfolgreich</returns>
    Public Shared Function SerialisiereObjekt_XML(ByVal Objekt As Object, ByVal AbsoluterPfad As String, _
            Optional ByRef ex_Serialisierung As System.Exception = Nothing) As Boolean

        Try

            ' File.Create overwrites an existing file.
            Using stream As Stream = File.Create(AbsoluterPfad)
                ' A Nothing object throws inside the Try, so it is logged and False is returned
                ' like any other failure.
                Dim serializer As New XmlSerializer(Objekt.GetType)
                serializer.Serialize(stream, Objekt)
            End Using

            Return True

        Catch ex As Exception

            ' Errors are never thrown to the caller; they come back through ex_Serialisierung and
            ' the return value.
            ex_Serialisierung = ex
            Fehler_Log_Datei_schreiben(ex, "Hinweis: Fehler bei der Serialisierung (Ziel: '" & AbsoluterPfad & "')")
            Return False

        End Try

    End Function

    ''' <summary>Deserialisieren eines Objekts im XML-Format</summary>
    ''' <param name="AbsoluterPfad">Absoluter Dateipfad, z.B."C:\Vermessung\vermessung.xml"</param>
    ''' <returns>Objekt, welches aus der Serialisierung gewonnen wird</returns>
    Public Shared Function DeSerialisiereObjekt_XML(ByVal Type As System.Type, ByVal AbsoluterPfad As String, _
            Optional ByVal ggf_Fehler_loggen As Boolean = True, _
            Optional ByRef ex_Deserialisierung As System.Exception = Nothing) As Object

        Try

            ' FileShare.Read allows other readers but makes the open fail while another handle is
            ' writing the file.
            Using stream As Stream = System.IO.File.Open(AbsoluterPfad, IO.FileMode.Open, FileAccess.Read, FileShare.Read)

                Dim serializer As New XmlSerializer(Type)
                Return serializer.Deserialize(stream)

            End Using

        Catch ex As Exception

            ex_Deserialisierung = ex
            If ggf_Fehler_loggen = True Then Fehler_Log_Datei_schreiben(ex, "Hinweis: Fehler bei der Deserialisierung (Quelle: '" & AbsoluterPfad & "')")
            ' A missing file, bad XML and a wrong type all give Nothing. Only ex_Deserialisierung
            ' tells them apart.
            Return Nothing

        End Try

    End Function

    ''' <summary>Deserialisieren eines Objekts im XML-Format</summary>
    ''' <typeparam name="t">Objekt</typeparam>
    ''' <param name="AbsoluterPfad">Absoluter Dateipfad, z.B."C:\Vermessung\vermessung.xml"</param>
    ''' <returns>Objekt, welches aus der Serialisierung gewonnen wird</returns>
    ''' <remarks>Verwendung:
    ''' Dim Value As SettingsValue = DirectCast(DeSerialisiereObjekt_XML(Of SettingsValue)(iram_sv_FileName), SettingsValue)</remarks>
    Public Shared Function DeSerialisiereObjekt_XML(Of t)(ByVal AbsoluterPfad As String) As Object

        Try

            Using stream As Stream = System.IO.File.Open(AbsoluterPfad, IO.FileMode.Open, FileAccess.Read, FileShare.Read)
                ' Unlike the non-generic overload, failures here are always logged, and the result
                ' still needs a cast to t.
                Dim serializer As New XmlSerializer(GetType(t))
                Return serializer.Deserialize(stream)
            End Using

        Catch ex As Exception

            Fehler_Log_Datei_schreiben(ex, "Hinweis: Fehler bei der Deserialisierung (Quelle: '" & AbsoluterPfad & "')")
            Return Nothing

        End Try

    End Function


    ''' <summary>Inhalt für die Combobox im Anfrage-XML bei der Option OA (TELLARAScript und Exzentrizität)</summary>
    Private Shared _Combobox_Liste_OA_Objektarten_CACHE As List(Of String)

    ''' <summary>Inhalt für die Combobox im Anfrage-XML bei der Option OA (TELLARAScript und Exzentrizität)</summary>
    Public Shared Function Combobox_Liste_OA_Objektarten() As List(Of String)

        ' The list is built once, and the same instance is returned to every caller, so changing
        ' it changes it everywhere.
        If _Combobox_Liste_OA_Objektarten_CACHE Is Nothing Then

            _Combobox_Liste_OA_Objektarten_CACHE = New List(Of String)
            ' Index 0 is the empty entry. Indices 1 to 8 must stay in the same order as the codes
            ' in the two mapping functions below.
            _Combobox_Liste_OA_Objektarten_CACHE.Add("")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("AufnPkt")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("GrenzPkt")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("BesGebP")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("BesTopP")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("SicherPkt")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("LageFP")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("SonstVP")
            _Combobox_Liste_OA_Objektarten_CACHE.Add("BesBWP")

        End If

        Return _Combobox_Liste_OA_Objektarten_CACHE

    End Function

    ''' <summary>Bezug von der Combobox mit dem Inhalt auf die Objektart "OA" herstellen</summary>
    ''' <param name="cmbOA_Index">Index der ausgewählten Combobox</param>
    ''' <returns>Objektart "OA"</returns>
    Public Shared Function Objektart_OA_zu_ComboboxIndex(ByVal cmbOA_Index As Integer) As String

        ' Maps a combobox index to its numeric object type code. Index 0 and unknown indices give
        ' an empty string.
        Select Case cmbOA_Index
            Case 1 : Return "13001"
            Case 2 : Return "11003"
            Case 3 : Return "31005"
            Case 4 : Return "61009"
            Case 5 : Return "13002"
            Case 6 : Return "19001"
            Case 7 : Return "13003"
            Case 8 : Return "51011"
            Case Else : Return String.Empty
        End Select

    End Function

    ''' <summary>Bezug von der Objektart "OA" auf die Combobox-Inhaltsnummer herstellen</summary>
    ''' <param name="OA">Objektart</param>
    ''' <returns>ComboboxIndex</returns>
    Public Shared Function Objektart_ComboboxIndex_zu_OA(ByVal OA As String) As Integer

        ' Accepts the numeric code, the short name or the AX_ name; "19001" has no AX_ name here.
        ' Anything else, including a different letter case, gives 0, the empty entry.
        Select Case OA

            Case "13001", "AufnPkt", "AX_Aufnahmepunkt" : Return 1
            Case "11003", "GrenzPkt", "AX_Grenzpunkt" : Return 2
            Case "31005", "BesGebP", "AX_BesondererGebaeudepunkt" : Return 3
            Case "61009", "BesTopP", "AX_BesondererTopographischerPunkt" : Return 4
            Case "13002", "SicherPkt", "AX_Sicherungspunkt" : Return 5
            Case "19001", "LageFP" : Return 6
            Case "13003", "SonstVP", "AX_SonstigerVermessungspunkt" : Return 7
            Case "51011", "BesBWP", "AX_BesondererBauwerkspunkt" : Return 8
            Case Else : Return 0

        End Select

    End Function

    ''' <summary>Die Ausgabe der Nummer in einer Rückmeldung oder in einem Anfrage-XML</summary>
    ''' <param name="Wert">Wert, der formatiert werden soll</param>
    ''' <param name="Nachkommastellen">Anzahl der Nachkommastellen</param>
    ''' <param name="Gesamtlänge_in_Zeichen">Gewünschte Länge der Nummer inkl. Nachkommastellen</param>
    Public Shared Function FormatNumber_Fixed_Rechtsbündig(ByVal Wert As Double, ByVal Nachkommastellen As Integer, _
            ByVal Gesamtlänge_in_Zeichen As Integer) As String

        ' Grouping is off, so no thousands separators appear. A decimal comma from the current
        ' culture is turned into a point.
        Dim strRet As String = FormatNumber(Wert, Nachkommastellen, TriState.True, TriState.False, TriState.False).Replace(",", ".")

        ' Results that are too long keep only their rightmost characters, so leading digits are
        ' dropped silently. Example: 123456.789 with 2 decimals and width 7 becomes "3456.79".
        If strRet.Length > Gesamtlänge_in_Zeichen Then
            Return Mid(strRet, strRet.Length - Gesamtlänge_in_Zeichen + 1)
        ElseIf strRet.Length < Gesamtlänge_in_Zeichen Then
            ' Shorter results are padded on the left. Example: 12.3456 with 3 decimals and width 8
            ' gives "  12.346".
            Return Space(Gesamtlänge_in_Zeichen - strRet.Length) & strRet
        Else
            Return strRet
        End If

    End Function

#End Region

#Region "Funktionen.Werte"

    ''' <summary>Rundungsfunktion eines Wertes (decimal) auf eine beliebige Nachkommastelle mit der Rundungsregel
    ''' "AwayFromZero"</summary>
    ''' <remarks>In der MSDN: "A closer examination of the unexpected rounding results reveals that they
    ''' are, in all but a single corner case, within a tenth of a cent from what one might expect.
    ''' These small differences can arise with both primitive and decimal types due to the imprecise
    ''' way in which many decimal fractions are represented at the bit level as binary values."</remarks>
    Public Shared Function RoundAwayFromZero(ByVal startValue As Decimal, Optional ByVal digits As Integer = 0) As Decimal

        ' If the scaled value exceeds the Decimal range, the OverflowException path falls back to
        ' Math.Round, which rounds midpoints to even.
        Try

            Dim test As Long
            ' Scaling by 10^(digits+1) makes the deciding digit the last integer digit. Example
            ' for 2.345 with digits 2: the scaled value is 2345, test is 5, the integer part of
            ' 234.5 is 234, adding 1 gives 235, and dividing by 100 gives 2.35. Decimal.Round would
            ' give 2.34 here. A negative value carries its sign in test: -2.345 gives -2.35.
            startValue = startValue * Convert.ToDecimal(Math.Pow(10, digits + 1))
            test = Math.Truncate(startValue) - (Math.Truncate(startValue / 10) * 10)
            startValue = Math.Truncate(startValue / 10)
            If Math.Abs(test) >= 5 Then startValue = startValue + Math.Sign(test)
            startValue = startValue / Convert.ToDecimal(Math.Pow(10, digits))
            Return startValue

        Catch ex As OverflowException

            ' Bei der Konvertierung in Decimal ist ein Overflow aufgetreten.
            Return Math.Round(startValue, digits)

        Catch ex As Exception

            ' Any other failure shows the host's error dialog and returns the value unrounded.
            Fehlerdialog(ex, "Fehler beim Runden eines Wertes (" & startValue & ")!")
            Return startValue

        End Try

    End Function

    ''' <summary>Rundungsfunktion eines Wertes (double) auf eine beliebige Nachkommastelle mit der Rundungsregel
    ''' "AwayFromZero"</summary>
    ''' <remarks>In der MSDN: "A closer examination of the unexpected rounding results reveals that they
    ''' are, in all but a single corner case, within a tenth of a cent from what one might expect.
    ''' These small differences can arise with both primitive and decimal types due to the imprecise
    ''' way in which many decimal fractions are represented at the bit level as binary values."</remarks>
    Public Shared Function RoundAwayFromZero(ByVal startValue As Double, Optional ByVal digits As Integer = 0) As Double

        ' NaN and Infinity cannot be converted to Decimal, so they are returned unchanged.
        If Double.IsNaN(startValue) OrElse Double.IsInfinity(startValue) Then Return startValue

        ' Ist der Typ Double außerhalb des Bereiches von Decimal angekommen, wird bereits hier
        ' abgebrochen, um keine unnötige Prozessrechenzeit zu verschwenden.

        ' Decimal.MinValue  : -79.228.162.514.264.337.593.543.950.335
        ' Decimal.MaxValue  :  79.228.162.514.264.337.593.543.950.335

        If startValue > Decimal.MaxValue OrElse startValue < Decimal.MinValue Then

            ' Values beyond about 7.9E28 cannot become Decimal, so they are rounded with
            ' Math.Round, which rounds midpoints to even.
            Return Math.Round(startValue, digits) ' Fallback

        Else

            ' Going through Decimal avoids binary representation errors. 2.675 as a Double
            ' converts to exactly 2.675 and rounds to 2.68 with two digits.
            Dim dec_rnd As Decimal = RoundAwayFromZero(Convert.ToDecimal(startValue), digits)

            ' Ist der Rückgabewert außerhalb des Bereiches von Double, wird getestet, ob das aufgrund
            ' der vorangestellten Bereichsüberschreitung ausgelöst worden ist.

            ' Double.MinValue  : -1,79769313486232E308 (entspricht der Zahl 
            ' -179.769.313.486.232.000.000.000.000.000.000.000.000.000.000.000.000.000.000.000,00 [308 Stellen vor dem Komma])
            ' Double.MaxValue  :  1,79769313486232E308

            If Convert.ToDouble(dec_rnd) < Double.MaxValue AndAlso Convert.ToDouble(dec_rnd) > Double.MinValue Then

                Return Convert.ToDouble(dec_rnd)

            Else

                Return Math.Round(startValue, digits) ' Fallback

            End If

        End If

    End Function

    ''' <summary>KM-Wert aus Koordinatenwert ermitteln</summary>
    ''' <param name="Koordinate">Koordinate des ausgewählten Rechts- oder Hochwerts</param>
    ''' <returns>Integer-Wert des Rechts- oder Hochwerts</returns>
    Public Shared Function KM_Wert_aus_Koordinate(ByVal Koordinate As Double) As Integer

        Try

            ' Convert.ToInt64 rounds half to even, so 5432123.5 becomes 5432124.
            Dim lngKoord As Long = Convert.ToInt64(Koordinate)

            If lngKoord.ToString.Length >= 6 Then

                ' With six or more digits, the three digits before the last three are returned.
                ' Example: 5432124 gives "432", which is returned as 432.
                Return lngKoord.ToString.Substring(lngKoord.ToString.Length - 6, 3)

            ElseIf lngKoord.ToString.Length = 5 Then

                ' With five digits, the first two are returned, so 54321 gives 54.
                Return lngKoord.ToString.Substring(0, 2)

            ElseIf lngKoord.ToString.Length = 4 Then

                ' With four digits, the first one is returned, so 1234 gives 1. Below 1000 the
                ' result is 0.
                Return lngKoord.ToString.Substring(0, 1)

            Else

                Return CInt("0")

            End If

        Catch ex As Exception

            ' NaN, infinity and values outside the Long range end here with 0.
            Return 0

        End Try

    End Function

    ''' <summary>Rechenvorgang bei Exzentrizitäten, die linear und schräg am Messpunkt anliegen</summary>
    Public Shared Sub ExzAusLin(ByVal Exz_linear As Double, ByRef dStrecke As Double, _
            ByRef dZenit As Double, _
            Optional ByVal LinExzArt_ist_schräg As Boolean = False)

        ' For a slope eccentricity, the offset lies along the line of sight and only lengthens the
        ' slope distance. A negative value shortens it.
        If LinExzArt_ist_schräg Then

            dStrecke += Exz_linear

        Else

            ' Otherwise the offset is horizontal. The slope distance is split into a horizontal
            ' part (|sin z|·s) and a vertical part (cos z·s), the offset is added to the
            ' horizontal part, and distance and zenith angle are rebuilt.
            If dStrecke > 0 Then

                Dim dHorizontal As Double
                Dim dVertikal As Double
                Dim dSinZenit As Double = Math.Sin(dZenit)
                dHorizontal = Math.Abs(dSinZenit) * dStrecke
                dVertikal = Math.Cos(dZenit) * dStrecke
                ' The sign of sin z is +1 in face one and -1 in face two, so the zenith correction
                ' is applied in the matching direction for both faces.
                Dim iZVZ As Integer = Math.Sign(dSinZenit)
                ' Example: s = 10, z = π/2 and e = 0.5 give a vertical part of practically 0. The
                ' distance becomes 10.5 and the zenith angle stays π/2.
                dStrecke = Math.Sqrt((dHorizontal + Exz_linear) ^ 2 + dVertikal ^ 2)
                dZenit = dZenit + iZVZ * Math.Atan(dVertikal / dHorizontal) - _
                    iZVZ * Math.Atan(dVertikal / (dHorizontal + Exz_linear))

            End If

        End If

    End Sub

    ''' <summary>Rechenvorgang bei Exzentrizitäten, die seitlich am Messpunkt anliegen</summary>
    Public Shared Sub ExzAusSeit(ByVal Exz_seitlich As Double, ByRef dStrecke As Double, _
        ByRef dRichtung As Double, ByRef dZenit As Double)

        ' Angles are in radians. With a zero or negative distance, all three values stay
        ' unchanged.
        If dStrecke > 0 Then

            Dim h0h As Double
            Dim iIndex As Integer
            ' h0h is the horizontal distance |s·sin z|. The sideways offset is applied at right
            ' angles to it.
            h0h = Math.Abs(dStrecke * Math.Sin(dZenit))
            ' Records whether the zenith angle lies in (0, π) or outside it, so the recomputed
            ' angle can be returned to the same half.
            If dZenit > 0 AndAlso dZenit < Math.PI Then
                iIndex = 1
            Else
                iIndex = 2
            End If
            ' The new horizontal distance is sqrt(h0h² + e²), and dividing it by the height
            ' difference cos z · s gives the tangent of the new zenith angle. Atan only returns
            ' values between -π/2 and π/2, which the steps below correct. At z = π/2 the division
            ' yields infinity, and Atan returns π/2.
            dZenit = Math.Atan((Math.Sqrt(h0h ^ 2 + Exz_seitlich ^ 2) / (Math.Cos(dZenit) * dStrecke)))
            ' The Atan result is moved back into the half recorded in iIndex: negative values are
            ' shifted by π, and angles outside (0, π) are mirrored.
            If dZenit < 0 Then
                If iIndex = 1 Then
                    dZenit += Math.PI
                Else
                    dZenit = Math.Abs(dZenit) + Math.PI
                End If
            Else
                If iIndex = 2 Then dZenit = Konstanten.PI_mal_2 - dZenit
            End If

            ' The direction turns by atan(e / h0h). For example, e = 1 at h0h = 10 adds 0.0997 rad
            ' (about 6.35 gon), and a negative e turns the other way.
            dRichtung += Math.Atan(Exz_seitlich / h0h)
            ' Example: s = 10, z = π/2 and e = 1 keep the zenith at π/2 and give s = sqrt(101) ≈
            ' 10.050.
            dStrecke = Math.Sqrt(Exz_seitlich ^ 2 + h0h ^ 2)
            dStrecke = Math.Abs(dStrecke / Math.Sin(dZenit))
            ' If the direction was within 0 to 2π before, adding or removing one full turn brings
            ' it back into that range.
            If dRichtung < 0 OrElse dRichtung > Konstanten.PI_mal_2 Then
                dRichtung = dRichtung - (Konstanten.PI_mal_2 * Math.Sign(dRichtung))
            End If

        End If

    End Sub

    ''' <summary>Schreibschutz einer Datei entfernen</summary>
    ''' <param name="sFile">Pfad der Datei, bei der der Schreibschutz entfernt werden soll.</param>
    ''' <returns>TRUE, wenn erfolgreich</returns>
    Public Shared Function RemoveWriteProtection(ByVal sFile As String) As Boolean

        If File.Exists(sFile) = False Then Return False

        Dim f As New FileInfo(sFile)

        With f

            Try

                ' Xor runs only while ReadOnly is set, so it clears that flag and keeps all
                ' others. True is also returned when the file was not read-only.
                If (.Attributes And FileAttributes.ReadOnly) <> 0 Then
                    .Attributes = .Attributes Xor FileAttributes.ReadOnly
                End If

                Return True

            Catch

                Return False

            End Try

        End With

    End Function

    ''' <summary>Decimalwert im Stundenformat darstellen. Z.B. 10,75 --> 10:45</summary>
    ''' <param name="sZeit">Vom Typ String, da im Stundenliste implizit ein Leerstring drin steht</param>
    ''' <param name="Nullwert">TRUE, wenn bei einem Leerstring eine 0 ausgegeben werden soll</param>
    ''' <returns>String mit einem festen Format von hh:mm</returns>
    Public Shared Function Decimalwert_in_Stundenformat(ByVal sZeit As String, _
                                                        Optional ByVal Nullwert As Boolean = False) As String
        Dim Kommazahl As Decimal = 0D

        Try

            ' An empty string counts as zero. Text that cannot be converted also leaves zero,
            ' through the empty Catch, so both end in the zero branch below.
            Kommazahl = If(sZeit = "", 0D, CDec(sZeit))

        Catch

        End Try

        ' Rounding to two decimals limits the minutes to steps of about 0.6. For example, 7.333
        ' becomes 7.33 and then 07:20.
        Kommazahl = Runden(Kommazahl, 2)

        If Kommazahl = 0 Then
            If Nullwert = False Then
                Return ""
            Else
                Return "0:00"
            End If
        End If

        Dim negativ As Boolean
        ' The sign is removed before splitting, so the hour and minute arithmetic only sees
        ' positive values. The "-" is added again at the end, so -1.5 becomes -01:30.
        If Kommazahl < 0 Then
            negativ = True
            Kommazahl = 0D - Kommazahl
        End If

        Dim Uhrzeit As Integer
        ' Assigning a Decimal to an Integer rounds half to even instead of truncating. So 10.75
        ' gives 11 here, the minutes below come out as -15, and the negative-minutes step turns
        ' this into 10:45.
        Uhrzeit = Math.Abs(Kommazahl)

        Dim Minuten As Integer
        If Kommazahl - Uhrzeit = 0 Then
            Minuten = 0
        Else
            Minuten = CInt((Kommazahl - Uhrzeit) * 60)
        End If

        ' This step is needed because the hour was rounded, not truncated. The remaining fraction
        ' lies between -0.5 and 0.5, so the minutes range from -30 to 30 before this step and
        ' never reach 60. Example: 1.5 rounds to 2, gives -30 minutes, and ends as 01:30.
        If Minuten < 0 Then
            Minuten = 60 + Minuten
            Uhrzeit -= 1
        End If

        Dim sr As String
        ' Hours always have at least two digits, so 5.25 becomes 05:15.
        sr = Uhrzeit.ToString("00") & ":" & Minuten.ToString("00")

        If negativ = True Then sr = "-" & sr
        Return sr

    End Function

    ''' <summary>Single-Array (Base64) auslesen und zurückgeben</summary>
    ''' <param name="Wert">Base64-String aus dem XML</param>
    ''' <returns>Array</returns>
    Public Shared Function XML_LeseSingleArray(ByVal Wert As String) As Single()

        Dim Data() As Byte = System.Convert.FromBase64String(Wert)
        ' The expected layout is a 4-byte Int32 count in machine byte order, followed by that many
        ' 4-byte Single values. Data shorter than 4 + 4·count throws ArgumentException, and a
        ' count of 0 gives an empty array.
        Dim DataLength As Int32 = System.BitConverter.ToInt32(Data, 0)
        Dim Results(DataLength - 1) As Single
        For i As Int32 = 0 To DataLength - 1
            Results(i) = BitConverter.ToSingle(Data, 4 + (i * 4))
        Next
        Return Results

    End Function

    ''' <summary>Zeichenhäufigkeit in String ermitteln (für Dezimaltrennzeichen "," bzw. "." oder ";" o.ä.)</summary>
    ''' <param name="str">Dezimalzeichen</param>
    ''' <param name="gesuchtes_Zeichen">Dezimalzeichen, dessen Häufigkeit ermittelt werden soll</param>
    ''' <returns>Häufigkeit</returns>
    Public Shared Function String_Zeichenhäufigkeit(ByVal str As String, ByVal gesuchtes_Zeichen As Char) As Integer

        ' Nothing gives 0. The comparison is case-sensitive.
        If str IsNot Nothing Then
            Dim i_Häufigkeit As Integer
            For i As Integer = 0 To str.Length - 1
                If str(i) = gesuchtes_Zeichen Then i_Häufigkeit += 1
            Next
            Return i_Häufigkeit
        Else
            Return 0
        End If

    End Function

#End Region

#Region "Funktionen.File / Directory"


#Region "Funktionen.Geräteinformationen"

    ''' <summary>
    ''' (Geräteinformationen)
    ''' 
    ''' Rückgabe des auf der Festplatte installierten FreeDiskSpace inkl. Maßeinheit
    ''' </summary>
    ''' <param name="Drive">Festplattenbezeichnung</param>
    Public Shared Function GetFreeSpace(ByVal Drive As String) As String

        Try
            Dim freeAvailable As Long
            Dim totalBytes As Long
            Dim TotalFreeBytes As Long

            Dim Ret As Long = _
                GetDiskFreeSpaceEx(Drive, freeAvailable, totalBytes, TotalFreeBytes)

            ' TotalFreeBytes counts all free bytes, while freeAvailable is limited to what the
            ' caller may use.
            Return Dateigröße_String_anhand_Bytes(TotalFreeBytes)

        Catch ex As Exception
            ' Any exception from the native call, such as a missing library, gives "unbekannt".
            Return "unbekannt"
        End Try

    End Function

    ''' <summary>
    ''' This is a Windows CE API in coredll.dll. The three byte counts come back through the ByRef
    ''' arguments.
    ''' </summary>
    Private Declare Auto Function GetDiskFreeSpaceEx Lib "coredll.dll" _
        (ByVal lpDirectoryName As String, _
        ByRef lpFreeBytesAvailable As ULong, _
        ByRef lpTotalNumberOfBytes As ULong, _
        ByRef lpTotalNumberOfFreeBytes As ULong) _
        As Boolean

    ''' <summary>
    ''' (Geräteinformationen)
    ''' 
    ''' Rückgabe der auf der Festplatte installierten TotalDiskSpace
    ''' </summary>
    ''' <param name="Drive">Festplattenbezeichnung</param>
    Public Shared Function GetTotalSpace(ByVal Drive As String) As String

        Try
            Dim freeAvailable As Long
            Dim totalBytes As Long
            Dim TotalFreeBytes As Long

            Dim Ret As Long = _
                GetDiskFreeSpaceEx(Drive, freeAvailable, totalBytes, TotalFreeBytes)

            Return Dateigröße_String_anhand_Bytes(totalBytes)

        Catch ex As Exception
            Return "unbekannt"
        End Try

    End Function

#End Region

    ''' <summary>Dateiname auf ungültige Zeichen prüfen (Prüfung auf die Zeichen
    ''' "?", ":", "*", "\", "/", "<", ">", "^", "|", """</summary>
    ''' <param name="Dateiname_ohne_Pfad">Dateiname ohne Pfad, jedoch mit Dateiendung</param>
    ''' <returns>TRUE, wenn der Dateiname gültig ist</returns>
    Public Shared Function ist_gültiger_Dateiname(ByVal Dateiname_ohne_Pfad As String) As Boolean

        ' Only these ten characters are rejected.
        If Dateiname_ohne_Pfad.Contains("?") = True Then Return False
        If Dateiname_ohne_Pfad.Contains(":") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("*") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("\") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("/") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("<") = True Then Return False
        If Dateiname_ohne_Pfad.Contains(">") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("^") = True Then Return False
        If Dateiname_ohne_Pfad.Contains("|") = True Then Return False
        If Dateiname_ohne_Pfad.Contains(ControlChars.Quote) = True Then Return False

        Return True

    End Function

    ''' <summary>Prüfung, ob ein Text in einer List(Of String) enthalten ist, analog zu "Contains",
    ''' jedoch ohne Beachtung der Groß-/Kleinschreibung</summary>
    ''' <param name="L">Zu prüfende Liste von String</param>
    ''' <param name="Suchtext">Zu suchender Text</param>
    ''' <returns>TRUE, wenn gefunden</returns>
    Public Shared Function ListOfString_Contains_IgnoreCase( _
                    ByVal L As List(Of String), _
                    ByVal Suchtext As String, _
                    Optional ByVal Trim As Boolean = True) As Boolean

        ' ToLower follows the current culture. With Trim set, both the search text and each entry
        ' are trimmed before comparing.
        If Trim = True Then
            Suchtext = Suchtext.ToLower.Trim
            For i As Integer = 0 To L.Count - 1
                If L(i).ToLower.Trim = Suchtext Then Return True
            Next
        Else
            Suchtext = Suchtext.ToLower
            For i As Integer = 0 To L.Count - 1
                If L(i).ToLower = Suchtext Then Return True
            Next
        End If

        Return False

    End Function

    ''' <summary>Nachforschen, ob eine bestimmte Datei in Verwendung ist und nicht gelöscht/kopiert/etc
    ''' werden kann</summary>
    ''' <param name="sFile">Pfad der Datei</param>
    ''' <returns>TRUE, wenn die Datei in Verwendung ist</returns>
    Public Shared Function FileInUse(ByVal sFile As String) As Boolean

        If File.Exists(sFile) Then

            Try

                ' Opening for read-write with no sharing fails while any other handle is open. Any
                ' other failure, such as a read-only attribute or missing rights, is also reported
                ' as in use. A missing file counts as not in use.
                Using fs As New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
                End Using

            Catch ex As Exception

                Return True

            End Try

        End If

        Return False

    End Function

    ''' <summary>Prüfung, ob eine Datei in Verwendung ist und solange zuwarten, bis diese Datei
    ''' nicht mehr in Verwendung ist</summary>
    ''' <param name="sFile">Pfad der Datei, die auf den freien Zugriff geprüft werden soll</param>
    ''' <param name="Timeout">Timeout-Zeit in Millisekunden [Default: 10 Sekunden]</param>
    ''' <param name="CheckInterval">Gewünschte Intervalle in Millisekunden, in welchen die Datei
    ''' auf Zugriffsmöglichkeit überprüft werden soll [Default: 250 ms]</param>
    ''' <returns>TRUE, wenn die Datei nicht (mehr) in Verwendung ist</returns>
    Public Shared Function FileInUse_WaitForUnlock(ByVal sFile As String, Optional ByVal Timeout As Integer = 10000, _
            Optional ByVal CheckInterval As Integer = 250) As Boolean

        ' Timeout-Stopwatch starten
        Dim Stoppuhr As New System.Diagnostics.Stopwatch : Stoppuhr.Start()

        ' The timeout is checked before sleeping, so the wait can exceed Timeout by up to one
        ' CheckInterval. With the defaults that allows about 40 checks.
        Do While FileInUse(sFile)

            ' Wenn Timeout als Endlos-Schleife geschaltet wird, ist die Entwicklung viel zu stark
            ' erschwert.
            If Stoppuhr.ElapsedMilliseconds >= Timeout Then Exit Do

            Threading.Thread.Sleep(CheckInterval)
            ' DoEvents keeps the UI responsive, so other event handlers can run while this waits.
            System.Windows.Forms.Application.DoEvents()

        Loop

        ' Timeout-Stopwatch stoppen
        Stoppuhr.Stop()

        ' Rückgabe
        Return Not FileInUse(sFile)

    End Function

#End Region

#Region "Funktionen.Vermessungsspezifisch"


    ''' <summary>Aus einem beliebigen String alle numerischen Werte herausfiltern. Aufzählungszeichen
    ''' wie Komma und Punkt bewusst herausnehmen</summary>
    ''' <param name="str">String, aus dem numerische Werte herausgefiltert werden sollen</param>
    ''' <param name="mit_Dezimaltrennzeichen">TRUE, wenn Dezimaltrennzeichen übernommen werden sollen</param>
    ''' <returns>String mit allen numerischen Werten</returns>
    Public Shared Function Numerische_Zeichen_aus_String_filtern(ByVal str As String, _
                                                                 Optional ByVal mit_Dezimaltrennzeichen As Boolean = False) As String

        If str Is Nothing Then Return String.Empty

        Dim ns As New StringBuilder

        For i As Integer = 0 To str.Length - 1

            ' Only ASCII digits are kept. "Pkt 12.5a" gives "125", or "12.5" when separators are
            ' kept; both ',' and '.' count as separators.
            Select Case str(i)
                Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                    ns.Append(str(i))
                Case ","c, "."c
                    If mit_Dezimaltrennzeichen = True Then ns.Append(str(i))
            End Select

        Next

        Return ns.ToString

    End Function

    ''' <summary>Nicht druckbare Zeichen (Steuerzeichen) aus einem String entfernen</summary>
    ''' <param name="Wert">Wert</param>
    ''' <returns>Bereinigter Wert</returns>
    Public Shared Function String_entferne_nicht_druckbare_Zeichen(ByVal Wert As String) As String

        ' Removes U+0000 to U+001F, including tab, CR and LF. DEL (U+007F) stays.
        Return System.Text.RegularExpressions.Regex.Replace(Wert, "[\x00-\x1f]", "")

    End Function

    ''' <summary>Strecke zwischen zwei Punkten ermitteln</summary>
    ''' <param name="X1">X1</param>
    ''' <param name="Y1">Y1</param>
    ''' <param name="X2">X2</param>
    ''' <param name="Y2">Y2</param>
    ''' <returns>Strecke</returns>
    Public Shared Function Strecke(ByVal Y1 As Double, ByVal X1 As Double, ByVal Y2 As Double, ByVal X2 As Double, _
            Optional ByVal Reduktionsfaktor As Double = 1) As Double

        ' The parameter order is Y1, X1, Y2, X2. A reduction factor of 0 yields infinity, or NaN
        ' for identical points.
        Dim Delta_X, Delta_Y As Double
        Delta_Y = Y2 - Y1
        Delta_X = X2 - X1

        Return Math.Sqrt(Delta_Y * Delta_Y + Delta_X * Delta_X) / Reduktionsfaktor

    End Function

    ''' <summary>Strecke und Richtungswinkel zwischen zwei Punkten rechnen</summary>
    ''' <param name="S">Strecke</param>
    ''' <param name="R">Richtungswinkel</param>
    ''' <param name="X1">X1</param>
    ''' <param name="Y1">Y1</param>
    ''' <param name="X2">X2</param>
    ''' <param name="Y2">Y2</param>
    Public Shared Sub Richtungswinkel(ByRef S As Double, ByRef R As Double, ByVal Y1 As Double, ByVal X1 As Double, _
                ByVal Y2 As Double, ByVal X2 As Double, Optional ByVal Reduktionsfaktor As Double = 1)

        Dim Delta_X, Delta_Y As Double
        Delta_Y = Y2 - Y1
        Delta_X = X2 - X1

        ' Y comes before X in the parameters. The distance is divided by the reduction factor,
        ' which defaults to 1.
        S = Math.Sqrt(Delta_Y * Delta_Y + Delta_X * Delta_X) / Reduktionsfaktor
        ' Replacing a zero dX avoids division by zero. dY / 1E-17 is huge, so Atan gives about
        ' ±π/2. If both deltas are zero, R becomes 0.
        If Delta_X = 0 Then Delta_X = 1.0E-17
        ' The bearing is measured from the X axis towards the Y axis. Atan alone only covers -π/2
        ' to π/2, so a negative dX needs π added.
        R = Math.Atan(Delta_Y / Delta_X)

        If Delta_X < 0 Then
            ' Example: dY = 1 and dX = -1 give -π/4 + π = 3π/4 ≈ 2.35619449 (150 gon), with S ≈
            ' 1.41421356.
            R += Math.PI
        End If

        ' This loop brings R into 0 to 2π. Example: dY = -1 and dX = 1 give -π/4, which becomes
        ' 7π/4 ≈ 5.49778714.
        While R < 0 OrElse R > Konstanten.PI_mal_2
            R = R - (Konstanten.PI_mal_2 * Math.Sign(R))
        End While

        ' R is truncated, not rounded, to 8 decimals; R is never negative at this point.
        R = Int(R * 100000000) / 100000000

    End Sub

    ''' <summary>Variablen aus einem gegebenen String ermitteln, eingeschlossen von einem sog.
    ''' "Klammeraffen", also mit "@". Beispiel: Beim Text "@Hallo@" wird die Variable "@Hallo@" in einer
    ''' Liste zurückgegeben. Tritt eine Variable zwei Mal oder öfter auf, wird sie nur einmal
    ''' ausgegeben (IgnoreCase).</summary>
    ''' <param name="Text">Ausgangsstring, in dem zu prüfen ist, ob Variablen enthalten sind (z.B. @xy@)</param>
    ''' <returns>List(Of String), in der alle gefundenen Variablen gespeichert werden</returns>
    ''' <remarks>Ausgangstext:                  12345@abc@def@@ZB@@@Zahl@@1234679@Text@abcdef@TT2
    ''' 
    ''' Folgende Rückgabewerte ergeben sich (stehen in der Liste): @abc@, @@, @Zahl@, @1234679@ und @abcdef@
    ''' (Insgesamt 5 Treffer)</remarks>
    Public Shared Function ermittle_Variablen_im_Text(ByVal Text As String) As List(Of String)

        Dim Ret As New List(Of String)

        If Not Text.Contains("@") Then Return Ret ' Es gibt keine Variablen zu ermitteln.

        Dim strBuilder As New StringBuilder

        For i As Integer = 0 To Text.Length - 1

            ' The first '@' opens a variable and the next one closes it. Characters in between are
            ' collected and characters outside are ignored, so "@@" yields the variable "@@".
            If Text(i) = "@" Then

                strBuilder.Append(Text(i))

                If strBuilder.Length = 1 Then

                    ' Anfang einer Variablen, noch nichts in die Ret-Liste schreiben

                Else

                    ' Duplicates are compared ignoring case and surrounding spaces, so the first
                    ' spelling found is kept.
                    If Not ListOfString_Contains_IgnoreCase(Ret, strBuilder.ToString) Then

                        ' Die gefundene Variable ist noch nicht in der Liste enthalten, also wird sie hinzugefügt.

                        Ret.Add(strBuilder.ToString)

                    End If

                    ' Gefundene Variable (egal ob hinzugefügt oder nicht) wird aus dem Stringbuilder entfernt.
                    strBuilder.Remove(0, strBuilder.Length)

                End If

            Else

                ' Außerhalb einer Variablen werden die Zeichen ignoriert
                If strBuilder.Length = 0 Then Continue For

                strBuilder.Append(Text(i))

            End If

        Next

        ' A variable still open at the end is discarded, so "@a@b@c" yields only "@a@".
        Return Ret

    End Function

#End Region


#Region "Funktionen.Komprimierung"


    Public Shared Function Compress(ByVal data As Byte()) As Byte()

        Using target As New MemoryStream
            ' This produces raw deflate data without a zlib or gzip header, and Decompress expects
            ' the same format.
            Using zipStream As New IO.Compression.DeflateStream(target, IO.Compression.CompressionMode.Compress)
                zipStream.Write(data, 0, data.Length)
            End Using
            ' ToArray is called only after the DeflateStream is disposed, because disposing writes
            ' the final block. MemoryStream.ToArray still works on a closed stream.
            Return target.ToArray
        End Using

    End Function

    Public Shared Function Decompress(ByVal data As Byte()) As Byte()

        Dim read As Integer
        Using source As New MemoryStream(data)
            Using target As New MemoryStream
                Using zipStream As New IO.Compression.DeflateStream(source, IO.Compression.CompressionMode.Decompress)
                    Dim buffer As Byte() = New Byte(4095) {}
                    ' Reads 4 KB chunks until Read returns 0. Corrupt input throws
                    ' InvalidDataException.
                    While InlineAssignHelper(read, zipStream.Read(buffer, 0, buffer.Length)) > 0
                        target.Write(buffer, 0, read)
                    End While
                End Using
                Return target.ToArray
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Assigns and returns the value, so an assignment can sit inside the While condition above.
    ''' </summary>
    Public Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

#End Region


    ''' <summary>Prüfung, ob eine PNR im Programm verwendet werden kann (bzw. ob in eine
    ''' Decimal umgewandelt werden kann)</summary>
    Public Shared Function PNR_als_Decimal_möglich(ByVal PNR As String) As Boolean

        Try

            ' IsNumeric follows the current culture.
            If PNR Is Nothing OrElse PNR.Trim = String.Empty OrElse Not IsNumeric(PNR) Then Return False
            If PNR.Contains(".") = True Then
                ' The converted value is discarded. Only whether the conversion, with '.' replaced
                ' by ',', throws decides the result.
                Dim dec As Decimal = Convert.ToDecimal(PNR.Replace(".", ","))
            End If
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    Public Shared Function GetGreatestCommonDivisor(ByVal a As Integer, ByVal b As Integer) As Integer

        Dim Rest As Integer
        ' This is Euclid's algorithm: (12, 18) → (18, 12) → (12, 6) → (6, 0) gives 6. With b zero
        ' or negative, a is returned unchanged.
        Do While b > 0
            Rest = a Mod b
            a = b
            b = Rest
        Loop
        Return a

    End Function

    ''' <summary>Der Rückgabewert gibt an, ob das System in einer 32-Bit- oder 64-Bit-Umgebung läuft.</summary>
    ''' <returns>TRUE, wenn eine 64-Bit-Umgebung vorliegt</returns>
    Public Shared Function is64Bit() As Boolean
        ' Always False here.
        Return False
    End Function

    Public Shared Function isWindows10() As Boolean
        ' Always False here.
        Return False
    End Function

    ''' <summary>List(Of String) vergleichen</summary>
    ''' <param name="List1">List1</param>
    ''' <param name="List2">List2</param>
    ''' <returns>TRUE, wenn Inhalt identisch</returns>
    Public Shared Function ListOfStringIdentisch(ByVal List1 As List(Of String), _
        ByVal List2 As List(Of String)) As Boolean

        If List1 Is Nothing AndAlso List2 Is Nothing Then Return True
        If List1 Is Nothing OrElse List2 Is Nothing Then Return False
        If Not List1.Count = List2.Count Then Return False

        For i As Integer = 0 To List1.Count - 1
            ' Order and case matter, because each pair is compared with String.Equals.
            If Not List1(i).Equals(List2(i)) Then Return False
        Next

        Return True

    End Function

    ''' <summary>List(Of Double) vergleichen</summary>
    ''' <param name="List1">List1</param>
    ''' <param name="List2">List2</param>
    ''' <returns>TRUE, wenn Inhalt identisch</returns>
    Public Shared Function ListOfDoubleIdentisch(ByVal List1 As List(Of Double), _
            ByVal List2 As List(Of Double)) As Boolean

        If List1 Is Nothing AndAlso List2 Is Nothing Then Return True
        If List1 Is Nothing OrElse List2 Is Nothing Then Return False
        If Not List1.Count = List2.Count Then Return False

        For i As Integer = 0 To List1.Count - 1
            ' Double.Equals treats NaN as equal to NaN, unlike =, so lists with NaN at the same
            ' position count as identical.
            If Not List1(i).Equals(List2(i)) Then Return False
        Next

        Return True

    End Function

    ''' <summary>Die Funktion HTML_Farbe liefert zu einem vorgegebenen Farbwert (Typ Color) einen HTML-Wert für die Farbe, 
    ''' wie er z.B. in Keyhole (*.kml) verwendet wird.</summary>
    ''' <returns> Zu einer Farbe (Farbe) gehöriger HTML-Wert (Format RRGGBB)</returns>
    Public Shared Function HTML_Farbe(ByVal Farbe As System.Drawing.Color) As String

        ' Hex gives uppercase digits without padding, so each channel is padded to two digits. Red
        ' 255, green 0 and blue 5 give "FF0005". Alpha is ignored.
        Return Hex(Farbe.R).ToString.PadLeft(2, "0"c) & Hex(Farbe.G).ToString.PadLeft(2, "0"c) & Hex(Farbe.B).ToString.PadLeft(2, "0"c)

    End Function

    ''' <summary>Hilfsroutine, um aus einem Datumsstring (Datum) eine Variable vom Typ DateTime zu erzeugen.
    '''          Die Uhrzeit (HH:MM) ist fakultativ
    ''' </summary>
    ''' <param name="Datum">Datumsstring im Format dd.MM.yyyy [HH:mm[:ss]]</param>
    ''' <returns>DateTime</returns>
    Public Shared Function DateFromString(ByVal Datum As String) As DateTime
        Try

            If String.IsNullOrEmpty(Datum) = False Then

                Dim Datumsanteil, Zeitanteil As String
                Datumsanteil = Nothing
                Zeitanteil = Nothing
                ' Only the first two space-separated parts are used, the date first and then the
                ' time.
                If Datum.Contains(" ") Then
                    Dim s() As String
                    s = Datum.Split(" "c)
                    Datumsanteil = s(0).Trim
                    Zeitanteil = s(1).Trim
                Else
                    Datumsanteil = Datum
                End If

                If String.IsNullOrEmpty(Datumsanteil) = False Then
                    Dim ds() As String
                    ds = Datumsanteil.Split("."c)
                    If ds.Length = 3 Then
                        ' A two-digit year yy becomes 20yy.
                        If ds(2).Length = 2 Then
                            ds(2) = "20" & ds(2)
                        End If

                        Dim ret As DateTime
                        ' The day comes first, then the month.
                        ret = New DateTime(CInt(ds(2)), CInt(ds(1)), CInt(ds(0)))

                        If String.IsNullOrEmpty(Zeitanteil) = False Then
                            Dim zs() As String
                            zs = Zeitanteil.Split(":"c)
                            If zs.Length = 2 OrElse zs.Length = 3 Then
                                ' The time parts are added as offsets, so an out-of-range value
                                ' such as 25 hours rolls into the next day instead of failing.
                                ret = ret.AddHours(CDbl(zs(0)))
                                ret = ret.AddMinutes(CDbl(zs(1)))
                                If zs.Length = 3 Then
                                    ret = ret.AddSeconds(CDbl(zs(2)))
                                End If
                            End If
                        End If

                        Return ret

                    End If

                End If

            End If

        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached = True Then System.Diagnostics.Debugger.Break()
        End Try

        ' Empty input, a wrong number of date parts and any conversion error all give
        ' DateTime.MinValue.
        Return DateTime.MinValue

    End Function

    Public Shared Function ReadAllLines(ByVal Datei As String) As List(Of String)

        Dim Zeilen As New List(Of String)
        ' UTF-8 is the default, but a byte-order mark still switches the decoding. Exceptions such
        ' as a missing file reach the caller.
        Using istream As New StreamReader(Datei, System.Text.Encoding.UTF8)
            Dim Zeile As String
            Do
                Zeile = istream.ReadLine()
                If Zeile IsNot Nothing Then Zeilen.Add(Zeile)
            Loop While Zeile IsNot Nothing
        End Using
        Return Zeilen

    End Function

#End Region

#Region "Funktionen.Enumeratoren"

    Public Enum eHinweisMitTimeout_Icon As Integer
        keins = 0
        OK = 1
        Fehler = 2
        Info = 3
    End Enum

    Public Enum eLogdatei_Datumsausgabe As Integer
        ohne = 0
        Datum_und_Uhrzeit = 1
        Datum_und_Uhrzeit_mit_Millisekunden = 2
        Datum_einmalig_nur_bei_erstem_Aufruf = 3
        Standard = ohne
        immer = Datum_und_Uhrzeit
    End Enum

#End Region

#Region "Funktionen.Ergänzungen_für_alle_NorbeTia_Projekte"

    Public Shared Sub WarteDialogAnzeigen( _
            ByRef ParentForm As System.Windows.Forms.Form, _
            ByVal Anzahl_Schritte As Integer, _
            Optional ByVal Text_Überschrift As String = "", _
            Optional ByVal Text_Info As String = "Bitte warten...", _
            Optional ByVal Marquee As Boolean = False, _
            Optional ByVal Abbruch_möglich As Boolean = False)

        ' This forwards to the host, so no dialog appears without a handler.
        RaiseEvent EventWarteDialogAnzeigen(ParentForm, Anzahl_Schritte, Text_Überschrift, _
                                            Text_Info, Marquee, Abbruch_möglich)

    End Sub

    Public Shared Sub WarteDialogPerformStep(Optional ByVal Add As Integer = 1)

        RaiseEvent EventWarteDialogPerformStep(Add)

    End Sub

    Public Shared Sub WarteDialogPerformStepMitInfoText(ByVal Infotext As String)
        RaiseEvent EventWarteDialogPerformStepMitInfoText(Infotext)
    End Sub

    Public Shared Function WarteDialogAbgebrochen() As Boolean

        Dim blnRet As Boolean
        ' Without a handler, False is returned, so loops polling this never see a cancellation.
        RaiseEvent EventWarteDialogAbgebrochenPrüfen(blnRet)
        Return blnRet

    End Function

    Public Shared Sub WarteDialogSchließen()
        RaiseEvent EventWarteDialogSchließen()
    End Sub

    Public Shared Sub Hinweis_mit_Timeout_anzeigen(ByVal Hinweis As String, _
                                                               ByVal Timeout_in_ms As Integer, _
                                                               Optional ByVal Icon As eHinweisMitTimeout_Icon = eHinweisMitTimeout_Icon.keins, _
                                                               Optional ByVal Abbruch_möglich As Boolean = True, _
                                                               Optional ByVal NonBlocking As Boolean = False)

        RaiseEvent EventHinweisMitTimeoutAnzeigen(Hinweis, Timeout_in_ms, Icon, Abbruch_möglich, NonBlocking)

    End Sub

    Public Shared Sub Hinweis_mit_Timeout_schließen()
        RaiseEvent EventHinweis_mit_Timeout_schließen()
    End Sub

    ''' <summary>
    ''' Statusmeldungen anzeigen
    ''' </summary>
    ''' <param name="txt">Text für die Statusleiste</param>
    Public Shared Sub StatusMeldung(ByVal txt As String)
        RaiseEvent EventStatusMeldung(txt)

    End Sub

    ''' <summary>Initialisierung für den Verbindungstest GPS</summary>
    Public Shared Sub Init_Verbindungstest_GPS()

        RaiseEvent EventInit_Verbindungstest_GPS()

    End Sub

    ''' <summary>Ausgabe der Daten für den Verbindungstest GPS.</summary>
    ''' <param name="Text">Einzuhängender Text</param>
    ''' <param name="als_Fehler_markieren">TRUE, wenn als Fehler markiert werden soll</param>
    Public Shared Sub Log_Verbindungstest_GPS(ByVal Text As String, Optional ByVal als_Fehler_markieren As Boolean = False)

        RaiseEvent EventLog_Verbindungstest_GPS(Text, als_Fehler_markieren)

    End Sub

    ''' <summary>Ausgabe der Daten und anzeigen
    ''' </summary>
    Public Shared Sub Log_Verbindungstest_anzeigen_GPS()

        RaiseEvent EventLog_Verbindungstest_anzeigen_GPS()

    End Sub

#End Region

End Class
