' Translates hardware-button hotkey messages into simulated keystrokes that depend on the device
' type, and declares small data holders for an exchange setting, line styles, reflector heights
' and point-search results. The GPS part adds one GNSS epoch per call to lists of measurement
' records. Each call checks the data's age, whether the records changed, and whether the base
' station changed, and tracks the worst coordinate quality, worst DOP, lowest satellite count and
' largest deviations. myMessageWindow receives WM_HOTKEY and hands the hotkey identifier to
' ButtonPressed. Vermerke_Messdaten must be called repeatedly with the same ByRef lists, "last
' record" variables and maxima, because each call compares against and updates the state the
' previous call left.
Imports GEO_mobile.Globale_Objekte

Imports System.Threading
Imports System.Runtime.InteropServices


Imports Microsoft.WindowsCE.Forms

Imports NorbeTia.Platforminfo
Imports NorbeTia.GPS


Partial Public NotInheritable Class Funktionen

#Region "Form_Hardwarekeys_Handler()"

   Partial Private Class Form_Hardwarekeys_Handler

      ''' <summary>
      ''' Maps a hotkey identifier to a keystroke by first branching on Platforminfo.Gerätetyp and
      ''' then on the code, so the same code (for example 193) yields Escape, F1, F6 or other keys
      ''' depending on the device. Device types and codes not listed send nothing. It is called from
      ''' WndProc, so the 300 ms sleep blocks the message window's thread before any key is sent.
      ''' </summary>
      Private Sub ButtonPressed(ByVal button As Integer)
         System.Threading.Thread.Sleep(300)
         ' Starts as False and is set only for code 197 on the IPAQ198/YUMA and MC50/CX50 devices;
         ' the keystroke for that case is chosen after the device switch.
         Dim Enter_oder_F10 As Boolean

         ' Tastencodierung abhängig vom Gerät
         Select Case Platforminfo.Gerätetyp
            Case Platforminfo.mögliche_Gerätetypen.PPC_IPAQ198, Platforminfo.mögliche_Gerätetypen.PPC_TRIMBLE_YUMA

               Select Case button
                  Case 193 : SendKeys("{F1}")
                  Case 194 : SendKeys("{F8}")
                  Case 195 : SendKeys("{F4}")
                  Case 196 : SendKeys("{F9}")
                  Case 197 : Enter_oder_F10 = True

                  Case 293 : SendKeys("{F6}")
                  Case 294 : SendKeys("{F2}")
                  Case 295
                  Case 296 : SendKeys("{F3}")
                  Case 297
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_ICONP222

               Select Case button
                  ' Chr(27) is the ASCII Escape character, sent as a one-character string.
                  Case 193 : SendKeys(Chr(27))
                  Case 194 : SendKeys("{F1}")
                  Case 195 : SendKeys("{SCROLLLOCK}")
                  ' Before sending F12, the shared key assignment Taste_F6 is repointed to
                  ' Keys.F12, so whatever reads Tastaturbelegung.Taste_F6 reacts to this key; the
                  ' change stays in effect after the call.
                  Case 196 : Tastaturbelegung.Taste_F6 = System.Windows.Forms.Keys.F12 : SendKeys("{F12}")
                  Case 197 : SendKeys("{F8}")
                  Case 293 : SendKeys("{F9}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_MC50, Platforminfo.mögliche_Gerätetypen.PPC_WinEmbedded_CX50
               Select Case button
                  ' Same pattern as for the ICONP222: Taste_F4 becomes F16 here and Taste_F6
                  ' becomes F14 on the next code, each only once that button has been pressed.
                  Case 193 : Tastaturbelegung.Taste_F4 = System.Windows.Forms.Keys.F16 : SendKeys("{F16}")
                  Case 194 : Tastaturbelegung.Taste_F6 = System.Windows.Forms.Keys.F14 : SendKeys("{F14}")
                  Case 195 : SendKeys("{F8}")
                  Case 196 : SendKeys("{F9}")
                  Case 197 : Enter_oder_F10 = True

                  Case 293 : SendKeys("{F1}")
                  Case 294
                  Case 295 : SendKeys("{F13}")
                  Case 296 : SendKeys("{F3}")
                  Case 297
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_DT50
               Select Case button
                  Case 195 : SendKeys(Chr(27))
                  Case 197 : SendKeys("{SCROLLLOCK}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_POCKETLOOX600
               Select Case button
                  Case 193 : SendKeys("{SCROLLLOCK}")
                  Case 194 : SendKeys("{F5}")
                  Case 195 : SendKeys("{F13}")
                  Case 196 : SendKeys(Chr(27))
                  Case 197 : SendKeys("{F14}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_TSTAR2
               Select Case button
                  Case 193 : SendKeys(Chr(27))
                  Case 194 : SendKeys("{SCROLLLOCK}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_NOKIA810
               Select Case button
                  Case 193 : SendKeys(Chr(27))
                  Case 194 : SendKeys("{SCROLLLOCK}")
                  Case 195 : SendKeys(".")
                  Case 196 : SendKeys("-")
                  Case 197 : SendKeys("{F14}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_HTCHD2
               Select Case button
                  Case 193 : SendKeys(Chr(27))
                  ' On this device two different codes produce the same Scroll Lock keystroke.
                  Case 194, 297 : SendKeys("{SCROLLLOCK}")
                  Case 195 : SendKeys("{F5}")
                  Case 196 : SendKeys("{F2}")
                  Case 197 : SendKeys("{F13}")
                  Case 293 : SendKeys("{F14}")
                  Case 295 : SendKeys("{UP}")
                  Case 296 : SendKeys("{DOWN}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_ICONIA_A500
               Select Case button
                  Case 193 : SendKeys("{F13}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_WinEmbedded_WT90
               Select Case button
                  Case 193 : SendKeys(Chr(27))
                  Case 194 : SendKeys("{F1}")
                  Case 195 : SendKeys("{F6}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_WinEmbedded_WBScanner

               Select Case button
                  Case 193 : SendKeys("{F6}")
               End Select

            Case Platforminfo.mögliche_Gerätetypen.PPC_WinEMBEDDED_WDC250

               Select Case button
                  Case 193 : SendKeys("-")
               End Select

         End Select

         ' One physical button serves two roles: while _Messagebox_wird_angezeigt is set it
         ' confirms the dialog with Enter, otherwise it sends F10.
         If Enter_oder_F10 Then
            If _Messagebox_wird_angezeigt Then
               SendKeys("{ENTER}")
            Else
               SendKeys("{F10}")
            End If
         End If
      End Sub

      ''' <summary>
      ''' Hidden message window whose WndProc sees the hotkey messages; for WM_HOTKEY the WParam
      ''' holds the hotkey identifier, so the codes tested in ButtonPressed must match the
      ''' identifiers the hotkeys carry.
      ''' </summary>
      Public Class myMessageWindow : Inherits Microsoft.WindowsCE.Forms.MessageWindow
         ''' <summary>
         ''' Windows message number for WM_HOTKEY.
         ''' </summary>
         Public Const WM_HOTKEY As Integer = &H312

         ''' <summary>
         ''' The handler passed in at construction; as a nested class it may call the private
         ''' ButtonPressed.
         ''' </summary>
         Private FH As Form_Hardwarekeys_Handler

         Public Sub New(ByVal FH As Form_Hardwarekeys_Handler)
            Me.FH = FH
         End Sub

         Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)
            Select Case ((msg.Msg))
               Case WM_HOTKEY : FH.ButtonPressed(msg.WParam.ToInt32())
            End Select
            ' Every message, hotkeys included, is still passed on to the base implementation after
            ' handling.
            MyBase.WndProc(msg)
         End Sub
      End Class 'MyMessageWindow

   End Class

#End Region

#Region "XML_Austausch_Geo8_Schritt1"

   ''' <summary>
   ''' Settings object for a Geo8 exchange step: the interface version is copied from
   ''' Geo8_Export_Schnittstellenversion when the object is created, and Anzahl_Tage defaults to 1;
   ''' both are public fields that callers may overwrite.
   ''' </summary>
   Public Class XML_Austausch_Geo8_Schritt1

#Region "Konstruktor"

      Public Sub New()
         Me.Schnittstellen_Version = Geo8_Export_Schnittstellenversion
         Me.Anzahl_Tage = 1  'DEFAULTS
      End Sub

#End Region

#Region "Felder, Eigenschaften"
      Public Schnittstellen_Version As Integer
      Public Anzahl_Tage As Integer
#End Region

   End Class

#End Region

#Region "Linienart_G8L"

   ''' <summary>
   ''' Line style record; ToString returns Name so list controls display it, and returns Nothing
   ''' while Name is unset. DashStyle and Ebene start as empty strings, NorbeTia_sichtbar as True,
   ''' and Breite and Farbe keep their type defaults.
   ''' </summary>
   Public Class Linienart_G8L

#Region "Felder, Eigenschaften"
      Public Name As String
      Public Breite As Integer
      Public DashStyle As String = ""
      Public Farbe As System.Drawing.Color
      Public Ebene As String = ""
      Public NorbeTia_sichtbar As Boolean = True
#End Region

#Region "Funktionen, Subs"
      Public Overrides Function ToString() As String
         Return Me.Name
      End Function
#End Region

   End Class

#End Region

#Region "Reflektorhoehe"

   ''' <summary>
   ''' Holds an identifier and a value, both as strings; zustaendigestelle is fixed to
   ''' "Reflektorhöhe" by the constructor. Bezeichner starts as Nothing but Wert as an empty string,
   ''' so readers must handle the two differently.
   ''' </summary>
   Public Class Reflektorhoehe

#Region "Konstruktor"

      Public Sub New()
         _zustaendigestelle = "Reflektorhöhe"
      End Sub

#End Region

#Region "Eigenschaften, Felder"

      Private _Bezeichner As String = Nothing
      Private _Wert As String = String.Empty
      Private _zustaendigestelle As String

      Public Property Bezeichner As String
         Get
            Return _Bezeichner
         End Get
         Set(ByVal value As String)
            _Bezeichner = value
         End Set
      End Property

      Public Property Wert As String
         Get
            Return _Wert
         End Get
         Set(ByVal value As String)
            _Wert = value
         End Set
      End Property

      Public Property zustaendigestelle As String
         Get
            Return _zustaendigestelle
         End Get
         Set(ByVal value As String)
            _zustaendigestelle = value
         End Set
      End Property

#End Region

   End Class

#End Region

#Region "PNR_Suchmessung_Daten()"

   ''' <summary>
   ''' Result record of a point search: PNR starts empty, Strecke and the coordinates start at 0,
   ''' and ist_Altpunkt starts as False.
   ''' </summary>
   Public Class PNR_Suchmessung_Daten
      Public PNR As String = String.Empty
      Public Strecke As Double
      Public X, Y, Z As Double
      Public ist_Altpunkt As Boolean

      Public Sub New()
      End Sub

   End Class

#End Region

#Region "GPS()"

   Partial Public NotInheritable Class GPS

#Region "Absteckmodus"

#Region "Form_Absteckmodus_konfigurieren"

#Region "Übergaben, Rückgaben"

      ''' <summary>
      ''' Shared cancel flag, initially False; being Shared, it is one value for the whole process,
      ''' not one per dialog instance.
      ''' </summary>
      Private Shared _Absteckmodus_OverlayForm_abgebrochen As Boolean = False

#End Region

#Region "InitForm - Eigenschaften"
      ''' <summary>
      ''' The overlay forms are declared WithEvents so that Handles clauses can bind to their
      ''' events; all of these are Shared, so only one instance of each dialog exists at a time.
      ''' </summary>
      Private Shared WithEvents _GPS_Einzelmessungsdialog_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

      Private Shared _GPS_Einzelmessungsdialog As ctrlGPS_Einzelmessung

      Private Shared WithEvents _Absteckmodus_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

      Private Shared _ctrl_AM As ctrlGPS_Absteckmodus_konfigurieren

#End Region

#End Region

#Region "GPSBogenschnitt"

      ''' <summary>
      ''' Starts as Nothing; shared by all GPS calls.
      ''' </summary>
      Private Shared _GPS_LST As String = Nothing

#Region "Übergaben, Rückgaben"
      Private Shared _GPSBogenschnitt_OverlayForm_abgebrochen As Boolean = False
#End Region

      Private Shared WithEvents _GPSBogenschnitt_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

      Private Shared _ctrl_BS As ctrlGPS_Bogenschnitt
#End Region

#Region "Konfiguration-Dialog"

      Private Shared _Absteckwerte_Sonne_Fehler_geloggt As Boolean = False

#End Region

      ''' <summary>
      ''' Shared image list, Nothing until assigned.
      ''' </summary>
      Private Shared _Punktverschub_Images_klein As ImageList = Nothing

#Region "Verbindungstest_mit_RTF_anzeigen_GPS"
      Private Shared _Verbindungstest_RTF_OverlayForm_GPS_abgebrochen As Boolean = False

      Private Shared WithEvents _Verbindungstest_RTF_Anzeige_GPS As ctrlRTF_Anzeige

      Private Shared WithEvents _Verbindungstest_RTF_OverlayForm_GPS As MideVo_Controls.NorbeTia_OverlayForm

#End Region

#End Region

#Region "Vermerke_Messdaten"

      ''' <summary>
      ''' Records one epoch into the Messung_* lists and returns False only when no antenna is
      ''' configured, the data is 4 or more seconds old, or the base station changed; otherwise it
      ''' returns True, even when nothing was stored. Every ByRef argument carries state between
      ''' calls: the Messung_letzter_* records drive change detection, Messung_SV keeps the minimum,
      ''' and the maxima only grow. Deviation tracking runs only when Messung_max_Abweichung_Epochen
      ''' is passed as a value other than Double.MinValue.
      ''' </summary>
      Public Shared Function Vermerke_Messdaten(ByRef GPS_Daten As List(Of GPS_Datensatz), _
                                                ByRef Messung_GGQ As List(Of GPS_Datensatz), _
                                                ByRef Messung_LLQ As List(Of GPS_Datensatz), _
                                                ByRef Messung_GGA As List(Of GPS_Datensatz), _
                                                ByRef Messung_GSA As List(Of GPS_Datensatz), _
                                                ByRef Messung_GST As List(Of GPS_Datensatz), _
                                                ByRef Messung_letzter_GGQ_Satz As GPS_Datensatz, _
                                                ByRef Messung_letzter_LLQ_Satz As GPS_Datensatz, _
                                                ByRef Messung_letzter_GGA_Satz As GPS_Datensatz, _
                                                ByRef Messung_letzter_GSA_Satz As GPS_Datensatz, _
                                                ByRef Messung_letzter_GST_Satz As GPS_Datensatz, _
                                                ByRef Messung_letzte_Basisstation As String, _
                                                ByRef Messung_SV As Integer, _
                                                ByVal GPS_KQ_prüfen_DB As Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert, _
                                                ByVal GPS_DOP_prüfen_DB As Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert, _
                                                ByRef Messung_max_KQ As Double, _
                                                ByRef Messung_max_DOP As Double, _
                                                Optional ByVal Daten_Alter_prüfen As Boolean = True, _
                                                Optional ByRef Messung_max_Abweichung_Epochen As Double = System.Double.MinValue, _
                                                Optional ByRef Messung_max_Abweichung_Mittel As Double = System.Double.MinValue, _
                                                Optional ByVal Antennenhöhe_für_Koordinatenkorrektur As Double = 0) As Boolean

         ' Each flag ends up True when that record type is new compared with the previous call, or
         ' when the antenna does not use that type, so an unused type never blocks acceptance.
         Dim Daten_vorhanden_GGQ As Boolean
         Dim Daten_vorhanden_LLQ As Boolean
         Dim Daten_vorhanden_GGA As Boolean
         Dim Daten_vorhanden_GSA As Boolean
         Dim Daten_vorhanden_GST As Boolean
         Dim SV_Aktuelle_Epoche As Integer
         Dim SV_Aktuelle_Epoche_GPS_GNSS_Satellitensysteme As Integer
         Dim X_Mittel_lokal As Double
         Dim Y_Mittel_lokal As Double
         Dim Z_Mittel_lokal As Double

         ' With no antenna configured the user is told to set one, and nothing is read or changed.
         If GPS_Antenne Is Nothing Then
            GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte Antennentyp in den Projekteinstellungen festlegen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Return False
         End If

         Dim aktuelle_Epoche As GPS_Epoche
         Dim DOP_Wert As Double
         Dim aktueller_GGA_Satz As GPS_Datensatz
         Dim aktueller_GGQ_Satz As GPS_Datensatz = Nothing
         Dim use_GGQ As Boolean
         Dim aktueller_GSA_Satz As GPS_Datensatz
         Dim aktueller_GST_Satz As GPS_Datensatz
         Dim use_GST As Boolean
         Dim KQ_Wert As Double
         Dim aktueller_LLQ_Satz As GPS_Datensatz = Nothing

         ' GGA is fetched before everything else because the age check compares its timestamp with
         ' that of the previous call.
         aktueller_GGA_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten)

         ' During an antenna test or with a simulated antenna the age check is switched off,
         ' whatever the caller passed.
         If Globale_Objekte.Antennentest_läuft OrElse (GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.Simulation) Then
            Daten_Alter_prüfen = False
         End If

         Dim use_LLQ As Boolean
         Dim Daten_Alter_Sekunden As Double
         ' The age is the gap between GGA timestamps, not wall-clock time. If the last GGA was at
         ' 12:00:00 and the current one is at 12:00:00.6, then 0.6 < 1, so the call returns True
         ' having stored nothing and leaves all state untouched. At 12:00:04 the gap is 4, which
         ' is ≥ 4, so the call clears the last GGA and returns False; the next call then skips the
         ' check because no previous GGA exists. Gaps from 1 up to just under 4 seconds proceed.
         If Daten_Alter_prüfen AndAlso Messung_letzter_GGA_Satz IsNot Nothing AndAlso aktueller_GGA_Satz IsNot Nothing Then
            Daten_Alter_Sekunden = aktueller_GGA_Satz.Daten_GGA.getDatumUhrzeit().Subtract(Messung_letzter_GGA_Satz.Daten_GGA.getDatumUhrzeit()).TotalSeconds
            If Daten_Alter_Sekunden < 1 Then
               Return True
            End If
            If Daten_Alter_Sekunden >= 4 Then
               GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Der letzte GNSS-Datensatz ist älter als 3 Sekunden!" + System.Environment.NewLine + System.Environment.NewLine + "Die aktuelle Messung wird verworfen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
               Messung_letzter_GGA_Satz = Nothing
               Return False
            End If
         End If

         aktueller_GSA_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten)
         aktueller_GST_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics)
         ' -1 marks "no value", so the maxima further down are only updated when a quality or DOP
         ' value was actually found.
         KQ_Wert = -1
         DOP_Wert = -1

         ' Entweder GGQ oder LLQ
         use_GGQ = GPS_Antenne.KANN_GGQ
         ' GGQ takes priority: LLQ and GST are evaluated only for antennas without GGQ. The GST
         ' record read above is kept even when use_GST is False, so it can still be stored and
         ' remembered at the end.
         use_LLQ = Not use_GGQ _
         AndAlso GPS_Antenne.KANN_LLQ
         use_GST = Not use_GGQ _
         AndAlso GPS_Antenne.KANN_GST

         ' GGQ supplies the coordinate quality, 2D or 3D depending on the project setting. The
         ' record is accepted only when its position quality is better than a navigation-only fix
         ' and it differs from the previous call's GGQ.
         If use_GGQ Then

            aktueller_GGQ_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GGQ_Echtzeitposition_mit_Koordinatenqualität)
            If Not aktueller_GGQ_Satz Is Nothing Then
               Select Case GPS_KQ_prüfen_DB
                  Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                     KQ_Wert = aktueller_GGQ_Satz.Daten_GGQ.Koordinatenqualität_in_Meter_2D
                  Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                     KQ_Wert = aktueller_GGQ_Satz.Daten_GGQ.Koordinatenqualität_in_Meter
               End Select

               If aktueller_GGQ_Satz.Daten_GGQ.Positionsqualität > GPS_Datensatz.GGQ.mögliche_Positionsqualitäten.keine_Echtzeitposition_Navigationslösung Then
                  Dim Satz_geaendert_GGQ As Boolean = False
                  If Not Messung_letzter_GGQ_Satz Is Nothing Then
                     ' A field-by-field comparison detects whether the receiver sent a new
                     ' sentence. The same sentence read twice counts as unchanged, a different
                     ' field count counts as changed, and having no previous record also counts as
                     ' changed.
                     If aktueller_GGQ_Satz.Datensatz_Felder.Length = Messung_letzter_GGQ_Satz.Datensatz_Felder.Length Then
                        For i As Integer = 0 To aktueller_GGQ_Satz.Datensatz_Felder.Length - 1
                           If aktueller_GGQ_Satz.Datensatz_Felder(i) <> Messung_letzter_GGQ_Satz.Datensatz_Felder(i) Then
                              Satz_geaendert_GGQ = True
                              Exit For ' Aus For-Schleife springen, sobald der Unterschied gefunden ist
                           End If
                        Next i
                     Else
                        Satz_geaendert_GGQ = True
                     End If
                  Else
                     Satz_geaendert_GGQ = True
                  End If

                  If Satz_geaendert_GGQ Then
                     Daten_vorhanden_GGQ = True
                  End If
               End If

            End If
         Else
            ' Without GGQ this flag is set True, so acceptance depends on LLQ and GST alone.
            Daten_vorhanden_GGQ = True
         End If

         If use_LLQ Then
            aktueller_LLQ_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.LLQ_Alrinor_lokale_Position_und_Qualität)
            If Not aktueller_LLQ_Satz Is Nothing Then
               ' LLQ supplies the quality only when GST is not used; both settings read the same
               ' Koordinatenqualität_in_Meter, because the LLQ data offers no separate 2D value
               ' here.
               If Not use_GST Then
                  Select Case GPS_KQ_prüfen_DB
                     Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                        KQ_Wert = aktueller_LLQ_Satz.Daten_LLQ.Koordinatenqualität_in_Meter
                     Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                        KQ_Wert = aktueller_LLQ_Satz.Daten_LLQ.Koordinatenqualität_in_Meter
                  End Select
               End If

               ' The LLQ position quality is compared against the GGQ enumeration's
               ' navigation-only threshold.
               If aktueller_LLQ_Satz.Daten_LLQ.Positionsqualität > GPS_Datensatz.GGQ.mögliche_Positionsqualitäten.keine_Echtzeitposition_Navigationslösung Then
                  Dim Satz_geaendert_LLQ As Boolean = False
                  If Not Messung_letzter_LLQ_Satz Is Nothing Then
                     If aktueller_LLQ_Satz.Datensatz_Felder.Length = Messung_letzter_LLQ_Satz.Datensatz_Felder.Length Then
                        For i As Integer = 0 To aktueller_LLQ_Satz.Datensatz_Felder.Length - 1
                           If aktueller_LLQ_Satz.Datensatz_Felder(i) <> Messung_letzter_LLQ_Satz.Datensatz_Felder(i) Then
                              Satz_geaendert_LLQ = True
                              Exit For ' Aus For-Schleife springen, sobald der Unterschied gefunden ist
                           End If
                        Next i
                     Else
                        Satz_geaendert_LLQ = True
                     End If
                  Else
                     Satz_geaendert_LLQ = True
                  End If

                  If Satz_geaendert_LLQ Then
                     Daten_vorhanden_LLQ = True
                  End If
               End If
            End If
         Else
            Daten_vorhanden_LLQ = True
         End If

         ' When used, GST overrides the quality with its 2D or 3D accuracy; unlike GGQ and LLQ it
         ' has no position-quality gate, only the change check.
         If use_GST Then
            aktueller_GST_Satz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics)
            If Not aktueller_GST_Satz Is Nothing Then
               Select Case GPS_KQ_prüfen_DB
                  Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                     KQ_Wert = aktueller_GST_Satz.Daten_GST.zweiDimensionaleGenauigkeit
                  Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                     KQ_Wert = aktueller_GST_Satz.Daten_GST.dreiDimensionaleGenauigkeit
               End Select

               Dim Satz_geaendert_GST As Boolean = False
               If Not Messung_letzter_GST_Satz Is Nothing Then
                  If aktueller_GST_Satz.Datensatz_Felder.Length = Messung_letzter_GST_Satz.Datensatz_Felder.Length Then
                     For i As Integer = 0 To aktueller_GST_Satz.Datensatz_Felder.Length - 1
                        If aktueller_GST_Satz.Datensatz_Felder(i) <> Messung_letzter_GST_Satz.Datensatz_Felder(i) Then
                           Satz_geaendert_GST = True
                           Exit For ' Aus For-Schleife springen, sobald der Unterschied gefunden ist
                        End If
                     Next i
                  Else
                     Satz_geaendert_GST = True
                  End If
               Else
                  Satz_geaendert_GST = True
               End If

               If Satz_geaendert_GST Then
                  Daten_vorhanden_GST = True
               End If
            End If
         Else
            Daten_vorhanden_GST = True
         End If

         ' An epoch is accepted when GGQ is new, or when both LLQ and GST are new. Example: an
         ' antenna with LLQ but without GST has Daten_vorhanden_GST set True above, so a new LLQ
         ' alone is enough.
         If (Daten_vorhanden_GGQ OrElse (Daten_vorhanden_LLQ AndAlso Daten_vorhanden_GST)) Then

            ' A missing GGA record leaves Daten_vorhanden_GGA False, and then nothing is stored
            ' below.
            If Not aktueller_GGA_Satz Is Nothing Then
               Dim Satz_geaendert_GGA As Boolean = False
               If Not Messung_letzter_GGA_Satz Is Nothing Then

                  If aktueller_GGA_Satz.Datensatz_Felder.Length = Messung_letzter_GGA_Satz.Datensatz_Felder.Length Then
                     For i As Integer = 0 To aktueller_GGA_Satz.Datensatz_Felder.Length - 1
                        If aktueller_GGA_Satz.Datensatz_Felder(i) <> Messung_letzter_GGA_Satz.Datensatz_Felder(i) Then
                           Satz_geaendert_GGA = True
                           Exit For ' Aus For-Schleife springen, sobald der Unterschied gefunden ist
                        End If
                     Next i
                  Else
                     Satz_geaendert_GGA = True
                  End If
               Else
                  Satz_geaendert_GGA = True
               End If

               If Satz_geaendert_GGA Then
                  Daten_vorhanden_GGA = True

                  ' Ändert sich die differentielle Basisstation während der Messung, wird die Messung verworfen
                  If Messung_letzte_Basisstation <> "" Then
                     If Messung_letzte_Basisstation <> aktueller_GGA_Satz.Daten_GGA.Differentielle_Basisstation _
                     AndAlso Not Globale_Objekte.Antennentest_läuft Then
                        GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die differentielle Basisstation hat sich während der aktiven Messung geändert!" + System.Environment.NewLine + System.Environment.NewLine + "Die aktuelle Messung wird verworfen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                        Return False
                     Else
                        Messung_letzte_Basisstation = aktueller_GGA_Satz.Daten_GGA.Differentielle_Basisstation
                     End If
                  Else
                     Messung_letzte_Basisstation = aktueller_GGA_Satz.Daten_GGA.Differentielle_Basisstation
                  End If

               End If
            End If ' Nothing?

            ' DOP - Prüfung
            If Not aktueller_GSA_Satz Is Nothing Then

               Select Case GPS_DOP_prüfen_DB
                  Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
                     DOP_Wert = aktueller_GSA_Satz.Daten_GSA.HDOP
                  Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
                     DOP_Wert = aktueller_GSA_Satz.Daten_GSA.PDOP
               End Select

               Daten_vorhanden_GSA = True
            End If
         End If

         ' KQ_Wert can be set even when the epoch is not stored below, so the maximum may include
         ' qualities of epochs that were never added; DOP_Wert is only set for accepted epochs.
         If KQ_Wert <> -1 Then
            If KQ_Wert > Messung_max_KQ Then Messung_max_KQ = KQ_Wert
         End If

         If DOP_Wert <> -1 Then
            If DOP_Wert > Messung_max_DOP Then Messung_max_DOP = DOP_Wert
         End If

         ' Aktuelle Satellitenanzahl
         aktuelle_Epoche = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epoche_aus_Cache(GPS_Daten)
         ' Counts the satellites used in the latest epoch's GSA for GPS, Glonass, Galileo and
         ' BeiDou; other constellations are not counted.
         If Not aktuelle_Epoche Is Nothing Then

            Dim verwendete_Satelliten As Dictionary(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
            verwendete_Satelliten = Global.NorbeTia.GPS.Funktionen.getVerwendeteSatelliten(aktuelle_Epoche.GSA)
            For Each lse As KeyValuePair(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit)) In verwendete_Satelliten
               Select Case lse.Key           ' Satellitengruppe
                  Case GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS
                     SV_Aktuelle_Epoche += lse.Value.Count
                     SV_Aktuelle_Epoche_GPS_GNSS_Satellitensysteme += lse.Value.Count
                  Case GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.Glonass,
                     GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.Galileo,
                     GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BeiDou
                     SV_Aktuelle_Epoche += lse.Value.Count
               End Select
            Next lse

            ' Messung_SV keeps the lowest count, with 0 meaning unset. Counts of 12, 10 and 14
            ' leave 10. A count of 0 stores 0, which the next call treats as unset and overwrites,
            ' so 0 then 9 leaves 9.
            If Messung_SV = 0 OrElse SV_Aktuelle_Epoche < Messung_SV Then Messung_SV = SV_Aktuelle_Epoche

         End If

         ' Maximal erreichte Abweichung zwischen Epochen und zum Mittel
         If Messung_max_Abweichung_Epochen <> System.Double.MinValue Then
            ' The deviations are computed over the GGA records stored so far, before this call's
            ' record is added below, and use the given antenna height for the coordinate
            ' correction.
            If Messung_GGA.Count > 1 Then
               Dim max_Abweichung_Epoche_zur_vorherigen As Double = System.Double.MinValue
               Dim max_Abweichung_Mittel_zur_vorherigen As Double = System.Double.MinValue
               Dim max_Abweichung_Epoche_zum_Mittel As Double = System.Double.MinValue
               Dim max_Abweichung_Mittel_zum_Mittel As Double = System.Double.MinValue
               Dim max_Abweichung_Differenz_Y As Double = System.Double.MinValue
               Dim max_Abweichung_Differenz_X As Double = System.Double.MinValue
               Dim max_Abweichung_der_Epochen_zur_vorherigen_Epoche As Double = System.Double.MinValue
               Dim max_Abweichung_der_Epochen_zum_Mittel As Double = System.Double.MinValue

               Koordinaten_aus_Messdaten(Messung_GGA, Y_Mittel_lokal, X_Mittel_lokal, Z_Mittel_lokal, 0.0, False, False, max_Abweichung_Epoche_zur_vorherigen, max_Abweichung_Mittel_zur_vorherigen, max_Abweichung_Epoche_zum_Mittel, max_Abweichung_Mittel_zum_Mittel, max_Abweichung_Differenz_Y, max_Abweichung_Differenz_X, 0.0, False, max_Abweichung_der_Epochen_zur_vorherigen_Epoche, max_Abweichung_der_Epochen_zum_Mittel, Antennenhöhe_für_Koordinatenkorrektur)

               If max_Abweichung_der_Epochen_zur_vorherigen_Epoche > Messung_max_Abweichung_Epochen Then Messung_max_Abweichung_Epochen = max_Abweichung_der_Epochen_zur_vorherigen_Epoche
               If max_Abweichung_der_Epochen_zum_Mittel > Messung_max_Abweichung_Mittel Then Messung_max_Abweichung_Mittel = max_Abweichung_der_Epochen_zum_Mittel
            Else
               ' With zero or one stored epoch there is nothing to compare, so both maxima start
               ' at 0.0.
               Messung_max_Abweichung_Epochen = 0.0
               Messung_max_Abweichung_Mittel = 0.0
            End If
         End If

         ' Nur geänderte, gültige Datensätze werden in die Messdaten übernommen
         If Daten_vorhanden_GGQ OrElse Daten_vorhanden_LLQ AndAlso Daten_vorhanden_GST Then
            If Daten_vorhanden_GGA Then
               If Daten_vorhanden_GSA Then

                  If Not aktueller_GGQ_Satz Is Nothing Then
                     Messung_GGQ.Add(aktueller_GGQ_Satz)
                  End If

                  If Not aktueller_LLQ_Satz Is Nothing Then
                     Messung_LLQ.Add(aktueller_LLQ_Satz)
                  End If

                  If Not aktueller_GST_Satz Is Nothing Then
                     Messung_GST.Add(aktueller_GST_Satz)
                  End If

                  ' GGA and GSA are always added as a pair, so those two lists stay equal in
                  ' length; GGQ, LLQ and GST are added only when present, so their counts can
                  ' differ.
                  Messung_GGA.Add(aktueller_GGA_Satz)
                  Messung_GSA.Add(aktueller_GSA_Satz)
               End If
            End If

         End If

         ' The last-record variables are overwritten on every call that gets this far, whether or
         ' not anything was stored, and Nothing is stored too, so a record type that is missing
         ' now counts as changed on the next call.
         Messung_letzter_GGQ_Satz = aktueller_GGQ_Satz
         Messung_letzter_LLQ_Satz = aktueller_LLQ_Satz
         Messung_letzter_GGA_Satz = aktueller_GGA_Satz
         Messung_letzter_GSA_Satz = aktueller_GSA_Satz
         Messung_letzter_GST_Satz = aktueller_GST_Satz

         Return True
      End Function

#End Region

   End Class

#End Region

End Class
