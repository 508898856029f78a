' Stands in for a GPS antenna by replaying NMEA lines from a text file named gps.txt.
' Antenne_verbinden looks for the file in the program folder and then in the parameter folder. It
' opens the file with shared read access and reads it once to the end, setting a KANN_* flag for
' each sentence type it finds. Hole_NMEA_Daten then reads lines in small batches, rewinding at the
' end so the file repeats without end, and drops vendor and duplicate sentences. Correction,
' driver and battery members either pass through to the file connection or return fixed "not
' supported" values.
Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Diese Klasse ermöglicht es, das Programm ohne eine angeschlossene GPS-Antenne auszuführen.<br/>
''' Die NMEA-Daten werden dabei aus der Datei 'gps.txt' im Programm- oder Parameterverzeichnis gelesen.
''' </summary>
Public Class GPS_Antennendummy
  Inherits GPS_Antenne_Basis

#Region " Eigenschaften "

  Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
    Get
      Return GPS_Antenne_Basis.mögliche_Antennentypen.Antennendummy
    End Get
  End Property

  Public Overrides ReadOnly Property Schnittstelle_konfigurierbar() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property NTRIP_Verbindung_konfigurierbar() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Each KANN_* flag is set only by the file scan in Antenne_verbinden, so all of them read False
  ''' before the first connect.
  ''' </summary>
  Private _KANN_GSV As Boolean
  Public Overrides ReadOnly Property KANN_GSV() As Boolean
    Get
      Return _KANN_GSV
    End Get
  End Property

  Private _KANN_GSA As Boolean
  Public Overrides ReadOnly Property KANN_GSA() As Boolean
    Get
      Return _KANN_GSA
    End Get
  End Property

  Private _KANN_GGA As Boolean
  Public Overrides ReadOnly Property KANN_GGA() As Boolean
    Get
      Return _KANN_GGA
    End Get
  End Property

  Private _KANN_GGQ As Boolean
  Public Overrides ReadOnly Property KANN_GGQ() As Boolean
    Get
      Return _KANN_GGQ
    End Get
  End Property

  Private _KANN_RMC As Boolean
  Public Overrides ReadOnly Property KANN_RMC() As Boolean
    Get
      Return _KANN_RMC
    End Get
  End Property

  Private _KANN_LLQ As Boolean
  Public Overrides ReadOnly Property KANN_LLQ() As Boolean
    Get
      Return _KANN_LLQ
    End Get
  End Property

  Private _KANN_GST As Boolean
  Public Overrides ReadOnly Property KANN_GST() As Boolean
    Get
      Return _KANN_GST
    End Get
  End Property

  Public Overrides ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property TRIMBLE_TPSDK_Treiber() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region " Methoden "

  ''' <summary>
  ''' Returns at once; Unterstützt_Verbindungstest is False for this class.
  ''' </summary>
  Public Overrides Sub Verbindungstest()

    ' Es wird keinerlei Verbindumgsaufbau unterstützt
    Exit Sub

  End Sub

#End Region

#Region " Antennen-Verbindung "

#Region " Eigenschaften "

  Private _NMEA_Daten As New System.Collections.Generic.List(Of String)

  ''' <summary>
  ''' Both objects are opened by Antenne_verbinden and closed by Antenne_trennen. The reader's
  ''' position is shared by the capability scan and Hole_NMEA_Daten.
  ''' </summary>
  Private _Daten_aus_Datei_FileStream As System.IO.FileStream = Nothing
  Private _Daten_aus_Datei_StreamReader As System.IO.StreamReader = Nothing

  Private _Antenne_Verbunden As Boolean = False

#End Region

#Region " Methoden "

  ''' <summary>
  ''' Closes the reader before its stream and ignores any exception, so the connected flag always
  ''' ends False. The parameter is not used. The fields keep their closed objects, but
  ''' Hole_NMEA_Daten returns early once the flag is False.
  ''' </summary>
  Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)

    Try
      If _Daten_aus_Datei_StreamReader IsNot Nothing Then
        _Daten_aus_Datei_StreamReader.Close()
        _Daten_aus_Datei_StreamReader.Dispose()
      End If
      If _Daten_aus_Datei_FileStream IsNot Nothing Then
        _Daten_aus_Datei_FileStream.Close()
        _Daten_aus_Datei_FileStream.Dispose()
      End If
    Catch exp As Exception
    End Try

    _Antenne_Verbunden = False

  End Sub

  ''' <summary>
  ''' The parameter is not used; the result is the connected flag as set below.
  ''' </summary>
  Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

    ' Never assigned, so the settings call below receives a zero handle.
    Dim hwndParent As IntPtr
    Dim Dateiname As String = String.Empty
    Dim Zeile As String

    Try

      ' Anfangswert der Variable rücksetzen
      _Antenne_Verbunden = False

      ' Looks in the program folder first and falls back to the parameter folder. If neither has
      ' gps.txt, the global path is set to empty. The chosen path is stored globally, where other
      ' code can read it.
      Globale_Objekte.Antennendummy_Datei = System.IO.Path.Combine(Globale_Objekte.ProgrammPfad, "gps.txt")
      If IO.File.Exists(Globale_Objekte.Antennendummy_Datei) = False Then
        Globale_Objekte.Antennendummy_Datei = System.IO.Path.Combine(Globale_Objekte.ParameterPfad, "gps.txt")
      End If

      If IO.File.Exists(Globale_Objekte.Antennendummy_Datei) = False Then
        Globale_Objekte.Antennendummy_Datei = String.Empty
      End If

      If Globale_Objekte.Antennendummy_Datei = String.Empty Then

        ' In this class the method is empty, so it leaves the path empty and the connect returns
        ' False.
        Verbindungseinstellungen_anzeigen(hwndParent)
        If Globale_Objekte.Antennendummy_Datei <> String.Empty Then
          Dateiname = Globale_Objekte.Antennendummy_Datei
        Else
          Return False
        End If

      Else

        Dateiname = Globale_Objekte.Antennendummy_Datei

      End If

      ' Clears every flag before the scan so that a new file does not keep a flag from an earlier
      ' one. Clearing GPGGA_vorhanden lets GNGGA lines through again until the next GPGGA is seen.
      _KANN_GGA = False : _KANN_GGQ = False : _KANN_GSV = False : _KANN_GSA = False
      _KANN_GST = False : _KANN_LLQ = False : _KANN_RMC = False
      GPGGA_vorhanden = False

      If IO.File.Exists(Dateiname) Then

        ' Closes any stream that is still open before reopening. FileShare.ReadWrite lets another
        ' process keep the file open for writing.
        Antenne_trennen()
        _Daten_aus_Datei_FileStream = New System.IO.FileStream(Dateiname, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        _Daten_aus_Datei_StreamReader = New System.IO.StreamReader(_Daten_aus_Datei_FileStream, System.Text.Encoding.Default)

        _NMEA_Daten.Clear() : _NMEA_Daten.TrimExcess()
        ' Reads to the end of the file. The reader is left at the end, so the first
        ' Hole_NMEA_Daten call rewinds to the start.
        Do While _Daten_aus_Datei_StreamReader.EndOfStream = False

          Zeile = _Daten_aus_Datei_StreamReader.ReadLine

          ' bei PC_Control Standardausgabe kann ein Text vorgestellt werden
          If Zeile.IndexOf("$") >= 1 Then Zeile = Zeile.Substring(Zeile.IndexOf("$")).Trim

          ' Substring(3, 3) needs at least six characters. For "$GNRMC,..." it skips the "$" and
          ' the two-letter talker ID and gives "RMC", so the talker does not affect the flags.
          If Zeile.Length > 6 Then

            ' A line sets at most one flag, because the checks form an ElseIf chain.
            If Zeile.Substring(3, 3).StartsWith("GGQ") Then

              _KANN_GGQ = True

            ElseIf Zeile.Substring(3, 3).StartsWith("GGA") Then

              _KANN_GGA = True

            ElseIf Zeile.Substring(3, 3).StartsWith("GSV") Then

              _KANN_GSV = True

            ElseIf Zeile.Substring(3, 3).StartsWith("GSA") Then

              _KANN_GSA = True

            ElseIf Zeile.Substring(3, 3).StartsWith("GST") Then

              _KANN_GST = True

            ElseIf Zeile.Substring(3, 3).StartsWith("LLQ") Then

              _KANN_LLQ = True

            ElseIf Zeile.Substring(3, 3).StartsWith("RMC") Then

              _KANN_RMC = True

            End If

          End If
        Loop

        ' Counts as connected even if no known sentence type was found.
        _Antenne_Verbunden = True

      Else
        ' Reached when the chosen file does not exist at this point.
        System.Windows.Forms.MessageBox.Show("Die Datei '" & Dateiname & "' mit den NMEA-Daten wurde nicht gefunden!" & System.Environment.NewLine & System.Environment.NewLine & "Bitte geben Sie in den Grundeinstellungen eine vorhandene Datei an.", "Hinweis", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1)
        _Antenne_Verbunden = False
      End If

    Catch exp As Exception

      ' Any open or read failure shows the message and leaves the dummy disconnected.
      System.Windows.Forms.MessageBox.Show("Datei '" & Dateiname & "' konnte nicht geöffnet werden!" & System.Environment.NewLine & System.Environment.NewLine & "Fehlermeldung: " & exp.Message, "Hinweis", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1)
      _Antenne_Verbunden = False

    End Try

    Return Antenne_verbunden

  End Function

  Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
    Get
      Return _Antenne_Verbunden
    End Get
  End Property

#End Region

#End Region

#Region " Echtzeitkorrekturen-Verbindung "

#Region " Methoden "

  ''' <summary>
  ''' Corrections share the single file connection.
  ''' </summary>
  Public Overrides Sub Echtzeitkorrekturen_trennen()

    Antenne_trennen(False)

  End Sub

  Public Overrides Sub Echtzeitkorrekturen_verbinden()

    ' Reopens the file and rescans it, which also resets the capability flags.
    Antenne_verbinden(False)

  End Sub

#End Region

#Region " Eigenschaften "

  Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
    Get
      Return Antenne_verbunden
    End Get
  End Property

#End Region

#End Region

#Region " Treiber-Verbindung "

#Region " Methoden "

  Public Overrides Sub Treiber_Deinitialisieren()

    ' Es gibt keinen Treiber

  End Sub

  Public Overrides Sub Treiber_Initialisieren()

    ' Es gibt keinen Treiber

  End Sub

  ''' <summary>
  ''' Does nothing here, which is why a missing gps.txt makes Antenne_verbinden fail.
  ''' </summary>
  Public Overrides Sub Verbindungseinstellungen_anzeigen(ByVal ParentWindowHandle As IntPtr)

  End Sub

#End Region

#Region " Eigenschaften "

  Public Overrides ReadOnly Property Treiber_initialisiert() As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#End Region

#Region " NMEA-Daten "

  ''' <summary>
  ''' Field state, so it outlives one Hole_NMEA_Daten call and is reset only by Antenne_verbinden.
  ''' </summary>
  Private GPGGA_vorhanden As Boolean = False
  ''' <summary>
  ''' Returns an empty list while disconnected. Otherwise it reads batches of four lines and filters
  ''' them, repeating until at least four lines survive or 50 ms have passed.
  ''' </summary>
  Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)

    Dim Ergebnisliste As New System.Collections.Generic.List(Of String)
    Dim Zeile As String
    Dim i, k, l As Integer
    Dim Zeile_verwerfen As Boolean
    Dim GSTart As String

    Dim sw As New System.Diagnostics.Stopwatch : sw.Start()

    If Antenne_verbunden = False Then Return Ergebnisliste

    If _Daten_aus_Datei_StreamReader IsNot Nothing Then

      Dim gewünschte_Anzahl_Befehle As Integer = 4

      Do While Ergebnisliste.Count < gewünschte_Anzahl_Befehle
        For i = 1 To gewünschte_Anzahl_Befehle
          ' Rewinding at the end makes the file loop. For an empty file ReadLine returns Nothing
          ' even after the rewind, so nothing is added and only the time limit ends the loop.
          If _Daten_aus_Datei_StreamReader.EndOfStream Then
            _Daten_aus_Datei_StreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
          End If
          Zeile = _Daten_aus_Datei_StreamReader.ReadLine
          If Zeile IsNot Nothing Then Ergebnisliste.Add(Zeile)
        Next

        If Ergebnisliste.Count > 0 Then
          ' Walks backwards so that RemoveAt does not shift entries that have not been checked
          ' yet.
          For k = Ergebnisliste.Count - 1 To 0 Step -1
            l = Ergebnisliste(k).IndexOf("$")
            ' If l is 1 or more, the prefix is cut; if l is 0, the line is kept as it is; if l is
            ' -1, the line is removed because it has no "$".
            If l >= 1 Then
              Ergebnisliste(k) = Ergebnisliste(k).Substring(l).Trim
            ElseIf l < 0 Then
              Ergebnisliste.RemoveAt(k)
            End If
          Next
        End If

        If Ergebnisliste.Count > 0 Then
          For k = Ergebnisliste.Count - 1 To 0 Step -1

            Zeile_verwerfen = False
            ' Lines of six characters or fewer are kept unfiltered.
            If Ergebnisliste(k).Length > 6 Then
              ' $PSIC8610,0,130210.90,                                                ' ---> Statusmeldung bei PC_Control Standardausgabe
              ' $PGSTAT,A33,,,,,,,,,,,,PC_CTRL,4.93,3b5ca1a4                          ' ---> Statusmeldung bei PC_Control verbose
              If Ergebnisliste(k).StartsWith("$PLEI") OrElse Ergebnisliste(k).StartsWith("$PSIC") Then
                Zeile_verwerfen = True
              Else
                ' Takes the talker ID and sentence type together; for example, "$GPGGA,..." gives
                ' "GPGGA".
                GSTart = Ergebnisliste(k).Substring(1, 5)
                Select Case GSTart

                  ' GLONASS GGA and all GGQ sentences are dropped.
                  Case "GLGGA", "GPGGQ", "GLGGQ"

                    Zeile_verwerfen = True

                  Case "GNGGA"

                    ' GNGGA is dropped once a GPGGA has been seen. The flag is a field and is
                    ' reset at each connect, so it persists across calls until the next reconnect.
                    Zeile_verwerfen = GPGGA_vorhanden

                  Case "GPGGA"

                    ' Because the batch is walked back to front, a GPGGA later in the batch sets
                    ' the flag before an earlier GNGGA in the same batch is checked, so that GNGGA
                    ' is dropped too.
                    GPGGA_vorhanden = True

                End Select
              End If
            End If

            If Zeile_verwerfen Then
              Ergebnisliste.RemoveAt(k)
            End If
          Next
        End If

        ' Checked only after a full batch, so a call can run past 50 ms. The count can also go
        ' beyond four: for example, three survivors from the first batch plus four from the second
        ' gives seven.
        If sw.ElapsedMilliseconds > 50 Then Exit Do

      Loop

    End If

    Return Ergebnisliste

  End Function

#End Region

#Region " Akku-Informationen "

  ''' <summary>
  ''' The battery members report "not available" as False or -1. The backing fields are never
  ''' written, so they stay at 0 and Date.MinValue.
  ''' </summary>
  Public Overrides ReadOnly Property Akkuabfrage_2_Akkus_vorhanden() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property Akkuabfrage_Restdauer() As Single
    Get
      Return -1
    End Get
  End Property

  Private _BatteryStatus_Prüfuhrzeit As Date = Date.MinValue
  Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
    Get
      Return _BatteryStatus_Prüfuhrzeit
    End Get
  End Property

  Public Overrides ReadOnly Property AkkuStatus() As Single
    Get
      Return -1
    End Get
  End Property

  Private _BatteryStatus1 As Single
  Public Overrides ReadOnly Property AkkuStatus1() As Single
    Get
      Return _BatteryStatus1
    End Get
  End Property

  Private _BatteryStatus2 As Single
  Public Overrides ReadOnly Property AkkuStatus2() As Single
    Get
      Return _BatteryStatus2
    End Get
  End Property

  Public Overrides ReadOnly Property AkkuAktiv1() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property AkkuAktiv2() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)

    ' Die Akkuabfrage wird nicht unterstützt

  End Sub

  Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Höhen-Offset in Metern, der zur über GPS verfügbaren Ellipsoidhöhe addiert werden muss,<br/>
  ''' um auf die vor Ort vorhandene Höhe über NN zu kommen
  ''' </summary>
  Public Overrides ReadOnly Property Höhenoffset() As Double
    Get
      Return 0
    End Get
  End Property

  ''' <summary>
  ''' -1 marks the signal strength as unknown.
  ''' </summary>
  Public Overrides ReadOnly Property Signalstärke() As Single
    Get
      Return -1
    End Get
  End Property

  Public Overrides ReadOnly Property Mountpointliste_unterstützt() As Boolean
    Get
      Return False
    End Get
  End Property

End Class
