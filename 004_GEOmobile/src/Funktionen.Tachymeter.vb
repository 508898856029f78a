' Copies settings from the INI file, the registry and global parameters into the tachymeter
' library's Parameter. Builds the prism list from the Prismen XML entries, picks the connection
' kind and parent form, and finally obtains the driver. The prism step goes through
' Funktionen_Auswahlhilfe.XML_Liste_zu_Typ, so Lade_XMLs must have run before. The driver is
' created only while none exists, so later calls refresh the parameters but keep the existing
' driver. The shared enums and delegate types defined after the class are used elsewhere.
Imports System.Collections.Generic
Imports NorbeTia.Basis
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports NorbeTia.Formeln.Koordinatensystem

Partial Public NotInheritable Class Funktionen
    Partial Public NotInheritable Class Tachymeter
        ''' <summary>
        ''' All steps share one Try, so an exception in any assignment skips the rest, including
        ''' driver creation, and shows the error dialog.
        ''' </summary>
        Public Shared Sub Globalen_Tachymetertreiber_laden_und_initialisieren()
            ' Every special setting is stored as a string; boolean settings are turned into "1" or
            ' "0".
            Try
                ''' <summary>
                ''' Bildet aus GEOWin.ini-Einstellungen die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.GSI_StandardPrisma) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GSI_StandardPrisma)

                ''' <summary>
                ''' Bildet aus GEOWin.ini-Einstellungen die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TPS1100_BR) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TPS1100_BR)

                ''' <summary>
                ''' Bildet aus GEOWin.ini-Einstellungen die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Tachymeter_COM_RTS) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Tachymeter_COM_RTS)

                ''' <summary>
                ''' Wird für SOKKIA-Einstellung benötigt.
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.SOKKIA_DX_Standardprisma) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.SOKKIA_DX_Standardprisma)

                ''' <summary>
                ''' Wird für ALRINOR_ATR_Einstellung benötigt.
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.ALRINOR_ATR_Modus) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.ALRINOR_ATR_Modus)

                ''' <summary>
                ''' Bildet aus GEOWin.ini-Einstellungen die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Tachymeter_SchnittstellenLog) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Tachymeter_SchnittstellenLog)

                ''' <summary>
                ''' Bildet aus GEOWin.ini-Einstellungen die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TRIMBLE_Funk_COM_Port) = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TPSDK_Funk_COM_Port)

                ''' <summary>
                ''' Automatisches Einloggen (CheckIDModeSetting) TCRA1101 an/aus
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.automatisch_Einloggen) = If(Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen, "1", "0")

                ''' <summary>
                ''' Bildet aus der Registry-Einstellung die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_H) = RegRead_MIDEVO("Prismensuche", "Sektor_H", "100")

                ''' <summary>
                ''' Bildet aus der Registry-Einstellung die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_V) = RegRead_MIDEVO("Prismensuche", "Sektor_V", "100")

                ''' <summary>
                ''' Bildet aus der Registry-Einstellung die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_SOKKIA) = RegRead_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit_SOKKIA", "8")

                ''' <summary>
                ''' Bildet aus der Registry-Einstellung die Tachymetereinstellungen ab
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_TRIMBLE) = RegRead_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit", "25")

                ''' <summary>
                ''' Zuletzt verwendetes Prisma für Vermessung
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.gewähltes_Prisma) = RegRead_MIDEVO("Tachymeter", "Prisma", "").Trim

                ''' <summary>
                ''' Temperatur für Schrägstreckenkorrektur
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.PPM_Temperatur) = RegRead_MIDEVO("PPM", "Temperatur", "20")

                ''' <summary>
                ''' Luftdruck für Schrägstreckenkorrektur
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.PPM_Luftdruck) = RegRead_MIDEVO("PPM", "Luftdruck", "1000")

                ''' <summary>
                ''' Format für Datenübertragung
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TRIMBLE_CheckIDModus) = RegRead_MIDEVO("Tachymeter", "CheckIDMode", "0")

                ''' <summary>
                ''' 0=falsche Buchstaben interpretieren;1=Abbruch
                ''' </summary>
                Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Sollwertabsteckung) = CStr(Globale_Objekte.Parameter.Sollwertabsteckung_Interpretiert)


                ' The list is recreated on each call, so repeated initialization does not
                ' accumulate duplicate prisms.
                Parameter.Prismenliste_aus_XML = New List(Of Parameter.Prisma_aus_XML)
                Dim Prisma_erweitert As Parameter.Prisma_aus_XML
                'Liste aus GEOParam.xml erstellen!
                For Each e In Funktionen_Auswahlhilfe.XML_Liste_zu_Typ(Funktionen_Auswahlhilfe.Typ.Prismen)
                    Prisma_erweitert = New Parameter.Prisma_aus_XML
                    ' The XML fields are moved crosswise: the value read from bezeichner/name goes
                    ' to Additionskonstante, and kennung/wert goes to Bezeichnung. The first
                    ' zustaendigestelle/id entry becomes the ID, which stays unset when the
                    ' element had none.
                    Prisma_erweitert.Additionskonstante = e.Bezeichnung
                    Prisma_erweitert.Bezeichnung = e.Kennung
                    If e.Zuständige_Stellen.Count > 0 Then Prisma_erweitert.ID = e.Zuständige_Stellen(0)
                    Parameter.Prismenliste_aus_XML.Add(Prisma_erweitert)
                Next e

                ' The COM port is passed along whatever connection kind is chosen below.
                Parameter.Verbindung.COM_Port = Globale_Objekte.Parameter.Tachymeterschnittstelle
                ' The order of the checks sets the priority when several flags are "1":
                ' Bluetooth, then radio, USB, TCP/IP, then Alrinor long range. Any value other
                ' than "1" counts as off, and COM is the fallback.
                If Globale_Objekte.Parameter.TachymeterBluetooth = "1" Then
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.Bluetooth
                ElseIf Globale_Objekte.Parameter.TachymeterFunk = "1" Then
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.Funk
                ElseIf Globale_Objekte.Parameter.TachymeterUSB = "1" Then
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.USB
                ElseIf Globale_Objekte.Parameter.TachymeterTCP_IP = "1" Then
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.TCP_IP
                ElseIf Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth = "1" Then
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRange_Bluetooth
                Else
                    Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.COM
                End If

                ' Bluetooth and radio values are copied regardless of the connection kind; only
                ' the Bluetooth case below may override channel and network ID.
                Parameter.Verbindung.Bluetooth_DeviceAddress = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Tachymeter
                Parameter.Verbindung.Bluetooth_DeviceName = Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter
                Parameter.Verbindung.Funk_Kanal = Globale_Objekte.Parameter.TachymeterFunk_Kanal
                Parameter.Verbindung.Funk_Linknummer = Globale_Objekte.Parameter.TachymeterFunk_Linknummer
                Parameter.Verbindung.Funk_NetzwerkID = Globale_Objekte.Parameter.TachymeterFunk_NetzwerkID
                ' With Bluetooth and the external radio flag "1", channel and network ID come from
                ' the INI. The external receiver is flagged only when both differ from "0", e.g.
                ' channel "3" with network ID "0" overrides the values but sets no flag.
                If Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.Bluetooth AndAlso GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TRIMBLE_Funk_extern) = "1" Then
                    Parameter.Verbindung.Funk_Kanal = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TRIMBLE_Funk_extern_Kanal)
                    Parameter.Verbindung.Funk_NetzwerkID = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TRIMBLE_Funk_extern_NetzwerkID)
                    If Parameter.Verbindung.Funk_Kanal <> "0" AndAlso Parameter.Verbindung.Funk_NetzwerkID <> "0" Then
                        Parameter.Verbindung.Funk_externer_Empfänger = True 'kein interner Empfänger
                    End If
                End If
                Parameter.Verbindung.ALRINOR_LongRange_Bluetooth_Device = Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device

                'Parentform je nach aktuellem Dialog wählen
                If Globale_Objekte.myfrmPolarPunktBerechnung IsNot Nothing AndAlso Globale_Objekte.myfrmPolarPunktBerechnung.Visible Then
                    Parameter.ParentForm = Globale_Objekte.myfrmPolarPunktBerechnung
                Else
                    Parameter.ParentForm = Globale_Objekte.myfrmMain
                End If

                ' The driver type comes from Tachymetertyp only at first creation; changing that
                ' setting later does not replace an existing driver here.
                If Globale_Objekte.Tachymetertreiber Is Nothing Then Globale_Objekte.Tachymetertreiber = Tachymeter_Basis.getTachymetertreiber(Globale_Objekte.Parameter.Tachymetertyp)
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler beim Laden des Tachymetertreibers!")
            End Try
        End Sub

    End Class


    Public Enum Abfrage_Punktdaten_Art
        Punkt = 0
        Lage = 1
        Höhe = 2
    End Enum

    Public Enum Midevo_Sound
        Messung_läuft = 0
        Messung_beendet = 1
        Messung_gespeichert = 2
        Messung_läuft_kurz = 3
        Messung_beendet_kurz = 4
        Tastenton = 5
    End Enum

    ''' <summary>
    ''' Wertebereich 0..5
    ''' </summary>
    Public Enum Lautstärke_Stufen
        Aus = 0
        Sehr_Leise = 1
        Leise = 2
        Standard = 3
        Laut = 4
        Sehr_Laut = 5
    End Enum

    Private Delegate Sub Warten_Schließen_Invoker()
    Private Delegate Sub Warten_PerformStep_Invoker(ByVal Add As Integer)
    Private Delegate Sub Warten_PerformStepMitInfoText_Invoker(ByVal Infotext As String)
    ''' <summary>
    ''' The ByRef parameter lets the invoked method hand the cancel state back to the caller.
    ''' </summary>
    Private Delegate Sub Warten_AbgebrochenPrüfen_Invoker(ByRef abgebrochen As Boolean)


    Public Enum ePNR_Eingabefeld_PunktInfo_Typ
        Koordinaten = 0
        GST_OA = 1
        DES_OA = 2
        ABM_OA = 3
        ABM_GST = 4
    End Enum

End Class
