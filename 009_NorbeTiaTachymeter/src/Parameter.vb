' Central configuration for the tachymeter drivers. String-valued special settings live in a
' shared dictionary keyed by eSpezielle_Einstellung and get their defaults on the first read;
' Sollwertabsteckung_Interpretiert reads one of them as an enum. Connection settings sit in the
' nested Verbindung class, and prism definitions sit in a list of Prisma_aus_XML. Messmodus and
' eTachymeterNummern supply the numeric codes that drivers switch on, and several enums carry
' alias members that share an earlier member's value.
Option Strict On
Imports NorbeTia.Tachymeter.Parameter.Verbindung
Public Class Parameter

  Public Enum eSpezielle_Einstellung
    GSI_StandardPrisma
    TPS1100_BR
    Tachymeter_COM_RTS
    SOKKIA_DX_Standardprisma
    ALRINOR_ATR_Modus
    Tachymeter_SchnittstellenLog
    Tachymeter_SchnittstellenLogPfad
    Sollwertabsteckung
    TRIMBLE_Funk_COM_Port
    Prismensuche_Sektor_H
    Prismensuche_Sektor_V
    Joystick_Geschwindigkeit_SOKKIA
    Joystick_Geschwindigkeit_TRIMBLE
    automatisch_Einloggen
    gewähltes_Prisma
    PPM_Temperatur
    PPM_Luftdruck
    TRIMBLE_CheckIDModus
    Statusmeldungen_ausgeben
    ''' <summary>
    ''' Each alias takes the value of the member it names, so all of its names address the same
    ''' dictionary entry: Suchsektor_H, Prismensuche_Horizontal and Prismensuche_Sektor_H all equal
    ''' 9.
    ''' </summary>
    ALRINOR_Prisma = GSI_StandardPrisma
    TPS1100_RTS = Tachymeter_COM_RTS
    SOKKIADX_Prisma = SOKKIA_DX_Standardprisma
    SchnittstellenLog = Tachymeter_SchnittstellenLog
    Sollwertabsteckung_Interpretiert = Sollwertabsteckung
    TPSDK_Funk_COM_Port = TRIMBLE_Funk_COM_Port
    Prismensuche_Horizontal = Prismensuche_Sektor_H
    Suchsektor_H = Prismensuche_Sektor_H
    Prismensuche_Vertikal = Prismensuche_Sektor_V
    Suchsektor_V = Prismensuche_Sektor_V
    Absteckgeschwindigkeit = Joystick_Geschwindigkeit_SOKKIA
    Joystick_Geschwindigkeit = Joystick_Geschwindigkeit_TRIMBLE
    Tachymeter_automatisch_einloggen = automatisch_Einloggen
    Vermessungsprisma = gewähltes_Prisma
    Temperatur = PPM_Temperatur
    Luftdruck = PPM_Luftdruck
    DataIDMode = TRIMBLE_CheckIDModus
  End Enum

  Public Enum eSollwertabsteckung
    Hz_anfahren
    Hz_V_anfahren
  End Enum

  Public Shared ParentForm As Windows.Forms.Form = Nothing 'als Control oder Form festlegen, um der Schnittstelle eine Referenz auf einen Invoke zu geben, wenn diese aus einem anderen Thread als dem  UI-Thread heraus aufgerufen wird


#Region "Spezielle Einstellungen"

  ''' <summary>
  ''' Spezielle_Einstellung checks this flag on every read and sets it once the defaults are filled
  ''' in.
  ''' </summary>
  Private Shared _Spezielle_Einstellungen_Defaultwerte_initialisiert As Boolean = False
  Private Shared _dictSpezielleEinstellungen As New Generic.Dictionary(Of eSpezielle_Einstellung, String)

  Public Shared ReadOnly Property Sollwertabsteckung_Interpretiert() As eSollwertabsteckung
    Get
      ' Only the exact string "0" selects Hz_anfahren; any other text, Nothing included, selects
      ' Hz_V_anfahren. The default is "0".
      If Spezielle_Einstellung(eSpezielle_Einstellung.Sollwertabsteckung) = "0" Then
        Return eSollwertabsteckung.Hz_anfahren
      Else
        Return eSollwertabsteckung.Hz_V_anfahren
      End If
    End Get
  End Property

  Public Shared Property Spezielle_Einstellung(ByVal Einstellung As eSpezielle_Einstellung) As String
    Get

      ' Defaults are filled on the first read, not on the first write; because defaults only fill
      ' missing keys, values written before that read are kept.
      If Not _Spezielle_Einstellungen_Defaultwerte_initialisiert Then
        Initialisiere_Defaultwerte_für_spezielle_Einstellungen()
        _Spezielle_Einstellungen_Defaultwerte_initialisiert = True
      End If

      If _dictSpezielleEinstellungen.ContainsKey(Einstellung) Then
        Return _dictSpezielleEinstellungen(Einstellung)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As String)
      ' A write stores any string, including Nothing, and overwrites a default; it does not
      ' trigger default initialisation.
      _dictSpezielleEinstellungen(Einstellung) = value
    End Set
  End Property

  Private Shared Sub Spezielle_Einstellungen_initialisiere_Defaultwert(ByVal Einstellung As eSpezielle_Einstellung, ByVal Defaultwert As String)
    If Not _dictSpezielleEinstellungen.ContainsKey(Einstellung) Then
      _dictSpezielleEinstellungen(Einstellung) = Defaultwert
    End If
  End Sub
  Private Shared Sub Initialisiere_Defaultwerte_für_spezielle_Einstellungen()

    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.GSI_StandardPrisma, "0")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.TPS1100_BR, "9600")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Tachymeter_COM_RTS, "0")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.SOKKIA_DX_Standardprisma, String.Empty)
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.ALRINOR_ATR_Modus, "2")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Tachymeter_SchnittstellenLog, "0")
    ' The log path defaults to a fixed file name in the current user's temp folder.
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Tachymeter_SchnittstellenLogPfad, System.IO.Path.Combine(System.IO.Path.GetTempPath, "IXRITRA_Tachymeter_Log.txt"))

    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Sollwertabsteckung, "0")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Prismensuche_Sektor_H, "100")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Prismensuche_Sektor_V, "100")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Joystick_Geschwindigkeit_SOKKIA, "8")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Joystick_Geschwindigkeit_TRIMBLE, "25")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.automatisch_Einloggen, "1")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.gewähltes_Prisma, String.Empty)

    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.PPM_Luftdruck, "1000")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.PPM_Temperatur, "20")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.TRIMBLE_CheckIDModus, "0")
    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.TRIMBLE_Funk_COM_Port, "1")

    Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Statusmeldungen_ausgeben, "0")
  End Sub

#End Region

  ''' <summary>
  ''' This auto-property has no initialiser, so it is Nothing until assigned.
  ''' </summary>
  Public Shared Property Prismenliste_aus_XML As Generic.List(Of Prisma_aus_XML)


#Region "Verbindung"

  Public Class Verbindung

    ''' <summary>
    ''' The defaults describe a serial connection on COM1; the Bluetooth and radio fields stay empty
    ''' until set.
    ''' </summary>
    Public Shared Property Verbindungsart As eVerbindungsart = eVerbindungsart.seriell
    Public Shared Property COM_Port As String = "COM1"
    Public Shared Property Bluetooth_DeviceAddress As String = ""
    Public Shared Property Bluetooth_DeviceName As String = ""
    Public Shared Property ALRINOR_LongRange_Bluetooth_Device As String = ""
    Public Shared Property Funk_Linknummer As String = ""
    Public Shared Property Funk_Kanal As String = ""
    Public Shared Property Funk_NetzwerkID As String = ""
    Public Shared Property Funk_externer_Empfänger As Boolean = False

    Public Enum eVerbindungsart
      seriell
      Bluetooth
      TCP_IP
      USB
      Funk
      ALRINOR_LongRangeBT
      Nicht_festgelegt
      ''' <summary>
      ''' The aliases share values with earlier members: Com is 0 like seriell, Trimble_TPSDK_USB is
      ''' 3 like USB, and ALRINOR_LongRange_Bluetooth is 5 like ALRINOR_LongRangeBT.
      ''' </summary>
      Com = seriell
      ALRINOR_LongRange_Bluetooth = ALRINOR_LongRangeBT
      Trimble_TPSDK_USB = USB
    End Enum

  End Class

#End Region


#Region "Prisma XML"

  Public Class Prisma_aus_XML
    ''' <summary>
    ''' All three fields are strings, so the addition constant is kept as text.
    ''' </summary>
    Public Property Additionskonstante As String = String.Empty
    Public Property Bezeichnung As String = String.Empty
    Public Property ID As String = String.Empty
  End Class

#End Region

  Public Enum Messmodus   'gleiche Konstanten wie in TPS_1100
    ''' <summary>
    ''' Members without an explicit value count on from the previous one, so aktueller_Modus is 0
    ''' and manuelle_Eingabe is 4.
    ''' </summary>
    aktueller_Modus        'Messmodus wird nicht kontrolliert (mit Abstandsmessung, automatisch angezielt)
    IR_Standard_F = 1       '1 IR-Mittelwertmessung
    IR_Fast_G = 2           '2 IR-Schnellmessung
    Winkel_W = 3            '3 Winkelmessungung ohne EDM
    manuelle_Eingabe        '4 es werden nur Winkel und keine Strecke gemessen
    IR_Standard_I = 5       '5 IR-Mittelwertmessung ohne Reflektor
    RL_Standard_R = 6       '6 Rotes Laserlot
    Messung_in_zwei_Teilen_E = 10
    ' Names 004 uses for the same modes: W = angles only, I = IR with prism, R/O = without prism,
    ' E = the two-part measurement (angle only after a distance), tracking = fast IR.
    WinkelUndStrecke = aktueller_Modus
    ''' <summary>
    ''' Aliases reuse the numeric codes, so a driver that switches on a base member also handles its
    ''' aliases. Geodimeter.Messen takes a distance for any alias of 1, 2 or 5, such as
    ''' Einzelmessung, Trackingmessung or Prismensuche, but not for Ohne_REFLEKTOR, which is 6.
    ''' </summary>
    Anzeige = aktueller_Modus
    Einzelmessung = IR_Standard_F
    F_GR = IR_Standard_F
    Trackingmessung = IR_Fast_G
    TM_permanent_und_DeltaS = IR_Fast_G
    W = Winkel_W
    Winkelmessung_Satz = Winkel_W
    Winkelmessung_Schwingung_messen = Winkel_W
    TM_kleinste_Winkelaenderung = Winkel_W
    Projektionsmessung = Winkel_W
    Polarer_Punkt = manuelle_Eingabe
    Winkelmessung = IR_Standard_I
    I = IR_Standard_I
    IR = IR_Standard_I
    Mit_REFLEKTOR = IR_Standard_I
    Prismensuche = IR_Standard_I
    Achsabsteckung_I_T = IR_Standard_I
    messen_BS_RS = IR_Standard_I
    R = RL_Standard_R
    O = RL_Standard_R
    Ohne_REFLEKTOR = RL_Standard_R
    Reflektorlos = RL_Standard_R
    F_NonPrism = RL_Standard_R
    Richtung = RL_Standard_R
    Richtungsmessung = RL_Standard_R
    Achsabsteckung_O = RL_Standard_R
    senkrechte_Tachymeter = RL_Standard_R
    messen_RS = RL_Standard_R
    Telemetriemessung = Messung_in_zwei_Teilen_E
    Distanzmessung = Messung_in_zwei_Teilen_E
    Höhenwinkelmessung = Messung_in_zwei_Teilen_E
    MittlereVorlage = Messung_in_zwei_Teilen_E
  End Enum

  ''' <summary>
  ''' Instrument numbers of the Selvatro drivers that set Tachynummer from this list.
  ''' </summary>
  Public Enum eTachymeterNummern
    ''' <summary>
    ''' The values are explicit and start at 501, so they do not depend on declaration order.
    ''' </summary>
    Num_SELVATRO_CTS = 501
    Num_SELVATRO_GTS = 502
    Num_SELVATRO_GTS_3B = 503
    Num_SELVATRO_GPT9000 = 504
  End Enum


End Class
