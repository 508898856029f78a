Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen
Imports InTheHand.Net
Imports System.IO.Ports

''' <summary>
''' This is the base class for all instrument drivers. It manages the one open link per connection
''' kind, logging, the selection of prisms and of drivers, and the default answers for functions an
''' instrument does not offer.
''' </summary>
Public MustInherit Class Tachymeter_Basis
    ''' <summary>
    ''' The tracking values S, R and Z are written by subclasses. All three at zero means tracking
    ''' is off.
    ''' </summary>
    Protected Trackingmodus_S_lokal As Double
    Protected Trackingmodus_R_lokal As Double
    Protected Trackingmodus_Z_lokal As Double
    ''' <summary>
    ''' The flag is only written through Prismensuche_läuft_lokal, so that every change also clears
    ''' the cancel request.
    ''' </summary>
    Private _Prismensuche_läuft_lokal As Boolean = False
    Protected Prismensuche_abbrechen_lokal As Boolean
    ''' <summary>
    ''' False until the first Alrinor read or a set. This ensures the instrument's ATR state is
    ''' queried at most once.
    ''' </summary>
    Private _ATR_automatisch_einschalten_initialisiert As Boolean = False
    Private _ATR_automatisch_einschalten As Boolean = True


    Public Enum eStatusmeldung
        leer = 0
        Schnittstelle_Öffnen
        Prisma_suchen
        Messung_erfolgt
        Punkt_anfahren
    End Enum

#Region "Abstrakte Methoden"
    ''' <summary>
    ''' positioniert das Fernrohr mit Hilfe der Motorsteuerung auf einen neuen Punkt
    ''' </summary>
    ''' <param name="dZenit"></param>
    ''' <param name="dRichtung"></param>
    ''' <param name="dStrecke"></param>
    ''' <remarks></remarks>
    Public MustOverride Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)

    ''' <summary>
    ''' löst in Abhängigkeit von der Einstellung des Tachymeters eine Messung aus (ATR oder normal)
    ''' Prisma muss eingelockt bzw. im ATR-Ausschnitt sein !
    ''' </summary>
    ''' <param name="Messmodus">eMessmodus_Punkt oder eMessmodus_Station -> bei Station wird ggf. P0 für die Kreisfeldlage abgefragt</param>
    ''' <param name="dRichtung">Richtung</param>
    ''' <param name="dStrecke">Schrägstrecke</param>
    ''' <param name="dZenit">Zenitwinkel</param>
    ''' <returns>true bei erfolgreichem Abschluss / false bei Abbruch oder Fehler</returns>
    Public MustOverride Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

    ''' <summary>
    ''' versucht die Motorsteuerung ein- oder auszuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Motorsteuerung_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' versucht die Anzielhilfe ein- oder auszuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function ATR_Anzielhilfe_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' gibt zurück, ob die Anzielhilfe eingeschaltet ist
    ''' </summary>
    ''' <returns>true wenn eingeschaltet / false wenn ausgeschaltet</returns>
    Public Overridable Function ATR_Anzielhilfe_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' versucht die Anzielhilfe (Objektverfolgungs-LED) ein- oder auszuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' gibt den Status der Objektverfolgungs-LED zurück
    ''' eingeschaltet oder nicht
    ''' </summary>
    ''' <returns>Status der Tracklight (true wenn eingeschaltet / false wenn ausgeschaltet)</returns>
    Public Overridable Function Tracklight_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' versucht den Laserpointer ein- oder auszuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' gibt den Status des Laserpointers zurück
    ''' eingeschaltet oder nicht
    ''' </summary>
    ''' <returns>Status des Laserpointers (true wenn eingeschaltet / false wenn ausgeschaltet)</returns>
    Public Overridable Function Laserpointer_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' versucht die Eingabe am Tachymeter auszuschalten / wieder einzuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function ATR_Lock_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' ermittelt, ob das ATR_Lock eingeschaltet ist oder nicht
    ''' </summary>
    ''' <returns>Status des ATR_Locks (true eingeschaltet / false ausgeschaltet)</returns>
    Public Overridable Function ATR_Lock_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' versucht die Joystickfunktion ein- oder auszuschalten
    ''' </summary>
    ''' <param name="Einschalten">true zum Einschalten, false zum Ausschalten</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Joystick_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' versucht, auf das Prisma einzuloggen
    ''' </summary>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function auf_Prisma_einloggen() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' startet die Prismensuche am Tachymeter (aktuell nur unterstützt von Trimble_TPSDK-Tachymetern)
    ''' </summary>
    ''' <param name="Modus">bei Aufruf mit "TSManagerPowerSearch PowerSearchModeTrackAfterLock" wird die Suche beendet und auf das Prisma eingelockt</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Prismensuche(ByVal Modus As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' ändert die Joystickgeschwindigkeit für H und V
    ''' </summary>
    ''' <param name="H">Wert kann zwischen 0 und 10 liegen / -1 bleibt unverändert</param>
    ''' <param name="V">Wert kann zwischen 0 und 10 liegen / -1 bleibt unverändert</param>
    ''' <returns>0 bei Erfolg / sonst Alrinor-Fehlercode</returns>
    Public Overridable Function Joystick_Geschwindigkeit_ändern(ByVal H As Double, ByVal V As Double) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' liefert den Lockstatus zurück
    ''' </summary>
    ''' <returns>
    ''' true wenn eingelockt
    ''' false wenn nicht eingelockt
    ''' </returns>
    Public Overridable Function Lockstatus() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' gibt die aktuellen Querneigungswerte des Neigungssensors zurück
    ''' </summary>
    ''' <param name="CrossIncline">Wert der Querneigung</param>
    ''' <param name="LengthIncline">Wert der Längsneigung</param>
    ''' <returns>true bei Messwert / false bei Fehler oder wenn nicht unterstützt</returns>
    Public Overridable Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        ' The out values are set to zero even though false is returned, so callers never read
        ' stale values.
        CrossIncline = 0
        LengthIncline = 0
        Return False
    End Function

    ''' <summary>
    ''' liefert den Status des Laserlots eingeschaltet oder nicht zurück
    ''' </summary>
    ''' <returns>true wenn eingeschaltet false wenn ausgeschaltet</returns>
    Public Overridable Function Laserlot_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' schaltet das Laserlot (Ein-/Ausgabeeinheit) ein bzw. aus
    ''' </summary>
    ''' <param name="Einschalten">true wenn einschalten / false wenn ausschalten</param>
    ''' <returns>FehlerNr bei Mißerfolg / 0 bei Erfolg</returns>
    Public Overridable Function Laserlot_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' ermittelt den Batteriestatus
    ''' </summary>
    ''' <returns>Wert zwischen 0.0% und 100.0% bzw. -1 wenn Status nicht unterstützt wird</returns>
    Public Overridable Function Batteriestatus() As Double
        Return -1
    End Function

    ''' <summary>
    ''' liest den add_Wert (Zusatzkonstante) vom Tachymeter
    ''' </summary>
    ''' <param name="Add">Ergebnis der Zusatzkonstante</param>
    ''' <returns>true wenn der Wert erfolgreich gelesen wurde</returns>
    ''' <remarks></remarks>
    Public Overridable Function Add_Lesen(ByRef Add As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' schreibt den add_Wert auf den Tachymeter
    ''' </summary>
    ''' <param name="Add">schreibt die Zusatzkonstante auf den Total Station</param>
    ''' <returns>true wenn Schreiben erfolgreich war / false wenn nicht</returns>
    ''' <remarks>wenn Add = String.Empty ist dann wird der add_Wert auf 0.0 gesetzt</remarks>
    Public Overridable Function Add_Schreiben(ByVal Add As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' verändert die Fernrohrlage der Totalstation Lage 1 oder Lage 2
    ''' </summary>
    ''' <param name="Lage_1_2">false für Lage 2 und true für Lage 1</param>
    ''' <returns>true wenn der Wechsel erfolgreich war / false bei Fehler</returns>
    ''' <remarks></remarks>
    Public Overridable Function Lage_wechseln(ByVal Lage_1_2 As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' liefert die aktuelle Richtung und den aktuellen Zenitwinkel
    ''' </summary>
    ''' <param name="Richtung">ermittelte Richtung</param>
    ''' <param name="Zenit">ermittelter Zenitwinkel</param>
    ''' <returns>true wenn der Wert erfolgreich gelesen wurde / false bei Fehler</returns>
    ''' <remarks></remarks>
    Public Overridable Function Richtung_und_Zenitwinkel_messen(ByRef Richtung As Double, ByRef Zenit As Double) As Boolean
        ' Both values are set to zero on false, so callers never keep values from an earlier
        ' reading.
        Richtung = 0
        Zenit = 0
        Return False
    End Function

    ''' <summary>
    ''' schaltet den Trackingmodus ein
    ''' </summary>
    ''' <returns>true bei Erfolg / false bei Fehler oder wenn nicht unterstützt</returns>
    Public Overridable Function Trackingmodus_einschalten() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' schaltet den Trackingmodus aus
    ''' </summary>
    ''' <returns>true bei Erfolg / false bei Fehler oder wenn nicht unterstützt</returns>
    Public Overridable Function Trackingmodus_ausschalten() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' bricht eine laufende Messung ab
    ''' </summary>
    Public Overridable Sub Messung_abbrechen()
    End Sub

#Region "Tracking"
    Public ReadOnly Property Trackingmodus_S() As Double
        Get
            Return Trackingmodus_S_lokal
        End Get
    End Property
    Public ReadOnly Property Trackingmodus_R() As Double
        Get
            Return Trackingmodus_R_lokal
        End Get
    End Property
    Public ReadOnly Property Trackingmodus_Z() As Double
        Get
            Return Trackingmodus_Z_lokal
        End Get
    End Property

    ''' <summary>
    ''' Tracking counts as active as soon as any one of S, R and Z is nonzero. For example, R = 0, S
    ''' = 12.3, Z = 0 gives true. Only all three at exactly 0 gives false.
    ''' </summary>
    Public ReadOnly Property Trackingmodus_aktiv() As Boolean
        Get
            If Trackingmodus_R_lokal = 0 AndAlso _
               Trackingmodus_S_lokal = 0 AndAlso _
               Trackingmodus_Z_lokal = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Protected Overloads Property Prismensuche_läuft_lokal() As Boolean
        Set(ByVal value As Boolean)
            ' Every set of the running flag, true or false, also clears any pending cancel
            ' request. A cancel requested before a search starts is therefore lost.
            _Prismensuche_läuft_lokal = value
            Prismensuche_abbrechen_lokal = False
        End Set
        Get
            Return _Prismensuche_läuft_lokal
        End Get
    End Property
    Public ReadOnly Property Prismensuche_läuft() As Boolean
        Get
            Return Prismensuche_läuft_lokal
        End Get
    End Property

    ''' <summary>
    ''' Only TPSDK drivers get an active cancel command. All other drivers must poll
    ''' Prismensuche_abbrechen_lokal themselves. That flag is cleared again as soon as
    ''' Prismensuche_läuft_lokal is set.
    ''' </summary>
    Public Sub Prismensuche_abbrechen()
        Prismensuche_abbrechen_lokal = True
        If ist_Trimble_TPSDK_Treiber Then
            Me.Prismensuche("cancel")
        End If
    End Sub

    ''' <summary>
    ''' gibt an, ob auf das Prisma automatisch eingeloggt werden soll bzw. die Option gesetzt werden soll
    ''' Standard: true
    ''' </summary>
    ''' <value>true wenn es automatisch eingeschaltet werden soll / ansonsten false</value>
    ''' <returns>true wenn automatisch eingeloggt wird / false wenn nichts veranlasst werden soll</returns>
    Public Shared Overloads Property automatisch_Einloggen() As Boolean
        Get
            ' Only the exact text "1" reads as true. Empty, missing or any other stored value
            ' reads as false.
            Return Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.automatisch_Einloggen) = "1"
        End Get
        Set(ByVal value As Boolean)
            Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.automatisch_Einloggen) = If(value = True, "1", "0")
        End Set
    End Property

    ''' <summary>
    ''' prüft, ob der Anmeldeversuch auf ein Prisma fehlgeschlagen ist
    ''' </summary>
    ''' <returns>false bei Anmeldeerfolg / true wenn Anmeldeversuch erfolglos</returns>
    ''' <remarks>wird nur von einzelnen Geräten überschrieben</remarks>
    Public Overloads Overridable Function automatisch_Einloggen_fehlgeschlagen() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Gibt an, bei welchem Tachymetertyp die Anzielhilfe automatisch eingeschaltet werden soll
    ''' bzw. setzt den Status entsprechend
    ''' </summary>
    ''' <value>true, wenn sie automatisch eingeschaltet werden soll</value>
    ''' <returns>true wenn es sie automatisch eingeschaltet werden soll</returns>
    Public Property ATR_automatisch_einschalten() As Boolean
        Get
            ' The stored ALRINOR_ATR_Modus setting only counts for these four Alrinor types. Every
            ' other type returns the cached field, which is True until the setter changes it.
            Select Case Tachymetertyp
                Case eTachymetertypen.Alrinor_TPS_1200_Serie, _
                        eTachymetertypen.Alrinor_TPS_TS_extFunk, _
                        eTachymetertypen.Alrinor_TPS_TS_RadioHandle, _
                        eTachymetertypen.Alrinor_TS_onboard
                    ' "0" and "1" override everything, including a value given to the setter. Any
                    ' other value, such as empty or unset, falls back to the cached state.
                    Select Case Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.ALRINOR_ATR_Modus)
                        Case "0"
                            Return False
                        Case "1"
                            Return True
                        Case Else
                            ' The instrument is asked only once, on the first read. Later reads
                            ' return that cached answer even if the ATR is switched on the
                            ' instrument in the meantime.
                            If _ATR_automatisch_einschalten_initialisiert = False Then
                                _ATR_automatisch_einschalten = ATR_Anzielhilfe_Status()
                                _ATR_automatisch_einschalten_initialisiert = True
                            End If
                    End Select
            End Select
            Return _ATR_automatisch_einschalten
        End Get
        Set(ByVal value As Boolean)
            _ATR_automatisch_einschalten = value
            ' Marking the value as initialized stops the first Alrinor read from replacing the set
            ' value with the instrument's status.
            _ATR_automatisch_einschalten_initialisiert = True
        End Set
    End Property
#End Region

#Region "Supports_XXXXXX"
    ''' <summary>
    ''' prüft, ob die Anfahrfunktionalität unterstützt wird
    ''' </summary>
    ''' <returns>true wenn Unterstützung vorhanden / ansonsten false</returns>
    Public ReadOnly Property unterstützt_Anfahren() As Boolean
        Get
            Return unterstützt_Anfahren_lokal
        End Get
    End Property
    Protected unterstützt_Anfahren_lokal As Boolean = False

    ''' <summary>
    ''' gibt an, ob das Tachymeter Telemetriekoordinaten mit einer ungenauen Schnittgenauigkeit liefert
    ''' liefert true für Alrinor-onboard- und Trimbletachymeter
    ''' </summary>
    ''' <returns>true wenn das Tachymeter Telemetriekoordinaten liefert / fals ansonsten</returns>
    Public ReadOnly Property unterstützt_Telemetrie() As Boolean
        Get
            Return unterstützt_Telemetrie_lokal
        End Get
    End Property
    Protected unterstützt_Telemetrie_lokal As Boolean = False

    ''' <summary>
    ''' überprüft, ob die Batteriestatusabfrage unterstützt wird
    ''' </summary>
    ''' <value>true -> ja / false -> nein</value>
    ''' <returns>false wenn die Abfrage nicht unterstützt wird (Alrinor-Felddisplays)</returns>
    ''' <remarks>wird verwendet, um zu überprüfen, ob die Abfrage auf einem Tachymeter möglich ist
    ''' das Batteriestatusabfangen bei der Messung (ohne Event) ist damit unterdrückt 
    ''' z.B. bei Alrinor-Felddisplays wo das Lesen des Batteriestatus nicht unterstützt wird 
    ''' sonst werden unnötige Timeouts bei einigen Tachys verursacht</remarks>
    Public ReadOnly Property unterstützt_Batteriestatus() As Boolean
        Get
            Return unterstützt_Batteriestatus_lokal
        End Get
    End Property
    Protected unterstützt_Batteriestatus_lokal As Boolean = False

    ''' <summary>
    ''' überprüft, ob das Prisma vom Tachymeter selbstständig gefunden und eingestellt werden kann
    ''' </summary>
    ''' <returns>true wenn das möglich ist / ansonsten false</returns>
    ''' <remarks>TPS_Prisma_einloggen</remarks>
    Public ReadOnly Property unterstützt_Prisma_einloggen() As Boolean
        Get
            Return unterstützt_Prisma_einloggen_lokal
        End Get
    End Property
    Protected unterstützt_Prisma_einloggen_lokal As Boolean = False
    ''' <summary>
    ''' überprüft, ob das Prisma nach der Messung und dem Anschauen automatisch vom Tachymeter eingeloggt wird
    ''' </summary>
    ''' <returns>true wenn das so ist / false wenn ansonsten</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property unterstützt_Auto_einloggen() As Boolean
        Get
            Return unterstützt_Auto_einloggen_lokal
        End Get
    End Property
    Protected unterstützt_Auto_einloggen_lokal As Boolean = False

    Public ReadOnly Property unterstützt_ATR_Automatik() As Boolean
        Get
            Return unterstützt_ATR_Automatik_lokal
        End Get
    End Property
    Protected unterstützt_ATR_Automatik_lokal As Boolean = False

    Public ReadOnly Property unterstützt_Tracklight() As Boolean
        Get
            Return unterstützt_Tracklight_lokal
        End Get
    End Property
    Protected unterstützt_Tracklight_lokal As Boolean = False

    Public ReadOnly Property unterstützt_Laserpointer() As Boolean
        Get
            Return unterstützt_Laserpointer_lokal
        End Get
    End Property
    Protected unterstützt_Laserpointer_lokal As Boolean = False

    Public ReadOnly Property unterstützt_Powersearch() As Boolean
        Get
            Return unterstützt_Powersearch_lokal
        End Get
    End Property
    Protected unterstützt_Powersearch_lokal As Boolean = False

    Public ReadOnly Property unterstützt_Libelle() As Boolean
        Get
            Return unterstützt_Libelle_lokal
        End Get
    End Property
    Protected unterstützt_Libelle_lokal As Boolean = False

    Public ReadOnly Property unterstützt_Trackingmodus() As Boolean
        Get
            Return unterstützt_Trackingmodus_lokal
        End Get
    End Property
    Protected unterstützt_Trackingmodus_lokal As Boolean = False
#End Region

    Private _Logdatei_Ausgabe_geprüft As Boolean = False
    Private _Logdatei_ausgeben As Boolean = False
    Private ReadOnly Property Logdatei_ausgeben() As Boolean
        Get
            If Not _Logdatei_Ausgabe_geprüft Then
                ' The log setting is read once per instance and then cached. Changing
                ' Tachymeter_SchnittstellenLog later has no effect on a driver that already
                ' exists. Only "1" switches logging on.
                If Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Tachymeter_SchnittstellenLog) = "1" Then
                    _Logdatei_ausgeben = True
                End If
                _Logdatei_Ausgabe_geprüft = True
            End If
            Return _Logdatei_ausgeben
        End Get
    End Property

    ''' <summary>
    ''' Unlike the switch, the path is read anew on every write, so a changed path takes effect at
    ''' once while logging stays on.
    ''' </summary>
    Private Shared ReadOnly Property Logdatei_Pfad() As String
        Get
            Return Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Tachymeter_SchnittstellenLogPfad)
        End Get
    End Property

    ''' <summary>
    ''' schreibt den übergebenen text in eine Logdatei, wenn ein entsprechender Eintrag für die Logdatei in der Ini-Datei gemacht wurde
    ''' ansonsten geschieht nichts!
    ''' </summary>
    ''' <param name="txt">Ausgabetext</param>
    Public Sub Logdatei_Ausgabe(ByVal txt As String)
        ' The log switch is checked here again, so callers may call this without checking it
        ' first.
        If Logdatei_ausgeben Then
            NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Logdatei_Pfad, txt, NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
        End If
    End Sub


    ''' <summary>
    ''' gibt an, ob der Tachymetertreiber aus einem eigenen Thread angesprochen werden kann
    ''' </summary>
    ''' <returns>true im Standard / wird von einzelnen Geräten überschrieben</returns>
    Public Overridable Function ist_Threadfähig() As Boolean
        ' The default is True. Drivers that must be called only from the creating thread override
        ' this.
        Return True
    End Function

#Region "Prismenvorauswahl (auch ohne Verbindung möglich!)"

    ''' <summary>
    ''' gibt die Prismenliste zurück
    ''' im Standard wird direkt Parameter.Prismenliste_aus_XML aufgerufen
    ''' wird von einigen Geräten überschrieben, um die Prismenliste zu modifizieren
    ''' </summary>
    ''' <returns>Liste aller Prismen</returns>
    Public Overridable Function Prismenliste() As List(Of Parameter.Prisma_aus_XML)
        ' This returns the shared parameter list itself. Overrides may return a changed list
        ' instead.
        Return Parameter.Prismenliste_aus_XML
    End Function

    ''' <summary>
    ''' This text stored as the selected prism means the user set the prism on the instrument, so
    ''' nothing is sent or looked up.
    ''' </summary>
    Public Const gewähltes_Prisma_manuelle_Einstellung_am_Tachymeter_Text As String = "Tachymetereinstellung"

    ''' <summary>
    ''' Gibt das für die Verbindung ausgewählte Prisma zurück - vom Benutzer ausgesucht
    ''' wird standardgemäß aus dem Parameter.gewähltes_Prisma ausgelesen und gesucht
    ''' wenn das Prisma nicht gefunden wird dann ist es das erste Prisma in der Liste!
    ''' falls noch kein Prisma gefunden wurde und der Text manuelle Einstellung am Tachymeter in den Parametern steht
    ''' dann wird nichts an den Tachymeter übermittelt und es wird auch nichts gesucht !
    ''' wird von einigen Geräten überschrieben z.B.: Zeiss_RecELTA -> kann interne Prismendaten vom Tachymeter selbst lesen
    ''' </summary>
    ''' <returns>gewähltes Prisma oder Nothing falls manuelle Einstellung am Tachymeter gewählt ist!</returns>
    Public Overloads Overridable Function gewähltes_Prisma() As Parameter.Prisma_aus_XML
        Dim gewählt As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.gewähltes_Prisma)
        ' The manual-setting text is checked before the list is loaded. With this setting, nothing
        ' is looked up and Nothing is returned, which means no prism is sent to the instrument.
        If gewählt = gewähltes_Prisma_manuelle_Einstellung_am_Tachymeter_Text Then
            Return Nothing
        End If

        Dim ListePrismen As List(Of Parameter.Prisma_aus_XML) = Prismenliste()

        If gewählt <> String.Empty Then
            For i As Integer = 0 To ListePrismen.Count - 1
                ' The list names are trimmed and both sides are lowercased, so the comparison
                ' ignores case and spaces around list entries. The first match wins.
                If ListePrismen.Item(i).Bezeichnung.ToLower.Trim = gewählt.ToLower Then
                    Return ListePrismen.Item(i)
                End If
            Next i
            ' Clearing the selection lets an unknown name fall through to the same first-prism
            ' fallback as an empty selection.
            gewählt = String.Empty
        End If

        ' An empty list returns Nothing even without the manual setting, so callers must handle
        ' Nothing on both paths.
        If gewählt = String.Empty AndAlso ListePrismen.Count > 0 Then
            Return ListePrismen.Item(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' wählt das Prisma für die Verbindung aus - kann von der Messungslogik des Gerätes abweichen!
    ''' z.B.: BT-Verbindungsaufbau
    ''' wird von einigen Geräten überschrieben z.B.: Zeiss_RecELTA -> kann interne Prismendaten vom Tachymeter selbst lesen
    ''' </summary>
    ''' <param name="Prisma">zu wählendes Prisma</param>
    ''' <returns>true bei Erfolg - ansonsten false</returns>
    Public Overloads Overridable Function wähle_Prisma(ByVal Prisma As Parameter.Prisma_aus_XML) As Boolean
        Return False
    End Function
#End Region

    ''' <summary>
    ''' gibt die Temperatur zurück, die im Tachymeter eingestellt ist
    ''' </summary>
    ''' <param name="Temperatur">Einstellung für die Richtigstellung</param>
    ''' <param name="Luftdruck">Einstellung für die Richtigstellung</param>
    ''' <returns>true bei Erfolg / false bei Fehler bzw. nicht unterstützt</returns>
    ''' <remarks>wird von Alrinor genutzt</remarks>
    Public Overridable Function GetAtmCorr(ByRef Temperatur As Double, ByRef Luftdruck As Double) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' schreibt die Werte für die atmosphärische Korrektur auf das Tachymeter
    ''' </summary>
    ''' <param name="Temperatur">Einstellung für die Richtigstellung</param>
    ''' <param name="Luftdruck">Einstellung für die Richtigstellung</param>
    ''' <returns>true bei Erfolg / false bei Fehler oder nicht unterstützt</returns>
    ''' <remarks></remarks>
    Public Overridable Function SetAtmCorr(ByVal Temperatur As Double, ByVal Luftdruck As Double) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' gibt die angewandte atmosphärische Korrektur zurück
    ''' </summary>
    ''' <returns>PPM Wert / 0 wenn nicht unterstützt</returns>
    ''' <remarks></remarks>
    Public Overridable Function PPM() As Double
        Return 0
    End Function

    ''' <summary>
    ''' prüft, ob die letzte Messung im TrackingModus erfolgte
    ''' kann als Alternative weil unzuverlässig im schnellen TrackingModus genutzt werden
    ''' wird von Selvatro überschrieben
    ''' </summary>
    ''' <returns>true wenn das letzte Mal im TrackingModus gemessen wurde / false wenn nicht</returns>
    ''' <remarks></remarks>
    Public Overridable Function I_Messung_im_Trackingmodus() As Boolean
        'meistens nicht gefragt
        Return False
    End Function


#End Region

#Region "Schnittstellensteuerung"
    ''' <summary>
    ''' The defaults are 19200 baud, 8 data bits, one stop bit and no handshake. Parität keeps the
    ''' enum's zero value, Parity.None. Drivers change these before the first open.
    ''' </summary>
    Protected Baudrate As Integer = 19200
    Protected Parität As Parity
    Protected Datenbits As Integer = 8
    Protected Stopbits As StopBits = StopBits.One
    Protected Handshake As Handshake = Handshake.None
    Private ReadOnly _Schnittstelle_Bluetooth As New Schnittstellen.Schnittstelle_Bluetooth

    ''' <summary>
    ''' gibt die Bluetooth-Schnittstelle zurück
    ''' </summary>
    Public ReadOnly Property Schnittstelle_Bluetooth() As Schnittstellen.Schnittstelle_Bluetooth
        Get
            Return _Schnittstelle_Bluetooth
        End Get
    End Property

    ''' <summary>
    ''' gibt an, ob die Schnittstelle geöffnet wurde oder nicht
    ''' vorher muss die Prüfung laufen
    ''' </summary>
    ''' <returns>true wurde geöffnet / false wurde nicht geöffnet (oder worde noch nicht geprüft)</returns>
    ''' <remarks></remarks>
    Protected Schnittstelle_wurde_geöffnet As Boolean = False
    ''' <summary>
    ''' This starts as True before any open or receive has happened.
    ''' </summary>
    Private _SchnittstellenManager_empfange_Daten_letzter_Status As Boolean = True
#End Region

#Region "Eigenschaften"
    Protected Tachynummer As Integer = 0
    Protected Tachyname As String = ""
    Public Enum eTachymetertypen
        manuelle_Eingabe = 0
        Geodimeter = 1
        GeoMax_Zoom_30_35 = 2
        Alrinor_TC1x00 = 3
        Alrinor_TCx00_1x10 = 4
        Alrinor_TDI = 5
        Alrinor_TPS_1100_Serie = 6
        Alrinor_TPS_1200_Serie = 7
        Alrinor_TPS_TS_extFunk = 8
        Alrinor_TPS_TS_RadioHandle = 9
        Alrinor_TS_onboard = 10
        Nikon_DTM_A_Serie = 11
        Sokkia_Set_AB = 12
        Sokkia_Set_C = 13
        Sokkia_Set_F = 14
        Sokkia_DX_IX = 15
        Sokkia_IX_Robotik = 16
        Sokkia_IX_Robotik_mit_RC = 17
        Stonex_R9 = 18
        SELVATRO_CTS = 19
        SELVATRO_GTS = 20
        SELVATRO_GTS_3B = 21
        SELVATRO_GPT9000 = 22
        SELVATRO_GPT9000_mit_RC = 23
        SELVATRO_PS = 24
        TRIMBLE_5600 = 25
        TRIMBLE_Focus30 = 26
        TRIMBLE_M3 = 27
        TRIMBLE_Mock = 28
        TRIMBLE_SSeries = 29
        Zeiss_CS_Serie = 30
        Zeiss_ELTA = 31
        Zeiss_RecELTA = 32
        ' Instruments 004 names that have no driver here.
        Masterfile = 33
        NDS_Nivel210 = 34
        NDS_Virtuell = 35
        Selvatro_Virtuell = 36
        ' Names 004 uses for the types above.
        Alrinor_TCA = Alrinor_TPS_1100_Serie
        Alrinor_TCR = Alrinor_TPS_1100_Serie
        Alrinor_TPS_1200 = Alrinor_TPS_1200_Serie
        Alrinor_TPS_seriell = Alrinor_TPS_1200_Serie
        Sokkia_DX = Sokkia_DX_IX
        Sokkia_seriell = Sokkia_DX_IX
        Selvatro_ES_Serie = SELVATRO_GTS
        Selvatro_GTS102N = SELVATRO_GTS
        Selvatro_GTS7xx = SELVATRO_GTS
        Selvatro_GPT_9000_mit_RC = SELVATRO_GPT9000_mit_RC
        Trimble_5500 = TRIMBLE_5600
        Trimble_S6 = TRIMBLE_SSeries
        Trimble_VX = TRIMBLE_SSeries
        Trimble_geschlossenes_Protokoll = TRIMBLE_SSeries
        Trimble_Virtuell = TRIMBLE_Mock
    End Enum
    ''' <summary>
    ''' A driver that does not set its type stays at manuelle_Eingabe, which disables the Alrinor ATR
    ''' logic.
    ''' </summary>
    Protected Tachytyp As eTachymetertypen = eTachymetertypen.manuelle_Eingabe
    ''' <summary>
    ''' gibt an, ob ein Trimble-Tachymeter über Trimble_TPSDK-Treiber angesteuert wird
    ''' </summary>
    ''' <remarks>wird beim Instanzieren innerhalb von Tachymeter_Trimble_TPSDK gesetzt</remarks>
    Protected Trimble_TPSDK_Treiber As Boolean = False
    ''' <summary>
    ''' gibt den Namen des zu verwendenden Trimble-Treibers an
    ''' </summary>
    ''' <remarks></remarks>
    Protected Trimble_TPSDK_DLL As String = String.Empty
    ''' <summary>
    ''' Created in SchnittstellenManager_Öffnen and set back to Nothing in
    ''' SchnittstellenManager_schließen.
    ''' </summary>
    Protected Trimble_TPSDK As Tachymeter_Trimble_TPSDK = Nothing

#End Region

#Region "Verbindung"
#Region "SchnittstellenManager_Öffnen"
    ''' <summary>
    ''' eröffnet die Verbindung zum Tachymeter
    ''' und setzt für jede Verbindungsart den Zeitfehler ein
    ''' </summary>
    ''' <param name="Flushbuffer_falls_offen">bei der Prüfung ob die Schnittstelle
    ''' geöffnet wurde, nachsehen ob noch Daten im Empfangspuffer stehen, falls die
    ''' Schnittstelle bereits geöffnet war!</param>
    ''' <returns>true bei ERFOLG false bei MISSERFOLG</returns>
    Public Function SchnittstellenManager_Öffnen(Optional ByVal Flushbuffer_falls_offen As Boolean = True) As Boolean
        Try
            If Not Trimble_TPSDK_Treiber Then
                Select Case Parameter.Verbindung.Verbindungsart
                    Case Parameter.Verbindung.eVerbindungsart.seriell
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            ' Serial settings come from the protected fields below. Subclasses
                            ' must set Baudrate, Parität and the others before the first open.
                            If Globale_Objekte.Schnittstelle_Seriell.Öffnen(Parameter.Verbindung.COM_Port, Baudrate, Parität, Datenbits, Stopbits, Handshake, True) Then
                                Schnittstelle_wurde_geöffnet = True
                                _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                Return True
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            ' If the link is already open, a flush throws away any stale reply
                            ' from an earlier command. Pass False where pending data must be kept.
                            If Flushbuffer_falls_offen Then
                                Globale_Objekte.Schnittstelle_Seriell.FlushBuffer()
                            End If
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.Bluetooth
                        ' The Bluetooth object's own state is checked as well as the flag, because
                        ' a failed Bluetooth receive closes only that object and leaves
                        ' Schnittstelle_wurde_geöffnet set to True. Without this check, a dropped
                        ' link would never be reopened.
                        If (Not Schnittstelle_wurde_geöffnet) OrElse (Not _Schnittstelle_Bluetooth.Schnittstelle_Geöffnet) Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            ' CLng throws on a non-numeric stored address. The exception is caught
                            ' below, logged, and the call returns False.
                            If _Schnittstelle_Bluetooth.Öffnen(New BluetoothAddress(CLng(Parameter.Verbindung.Bluetooth_DeviceAddress)), Parameter.Verbindung.Bluetooth_DeviceName, "", 10000) Then
                                Schnittstelle_wurde_geöffnet = True
                                _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                Return True
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            ' TCP/IP always connects to the local loopback address on port 50000.
                            ' The connection parameters are not used here.
                            If Globale_Objekte.Schnittstelle_TCP_IP.Öffnen("127.0.0.1", CInt("50000")) Then
                                Schnittstelle_wurde_geöffnet = True
                                _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                Return True
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            If Flushbuffer_falls_offen Then
                                Globale_Objekte.Schnittstelle_TCP_IP.FlushBuffer()
                            End If
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.Funk
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            ' AndAlso makes sure CInt is never called on an empty link number, and
                            ' an empty number fails without an open attempt. A non-numeric value
                            ' throws and ends up in the Catch. The radio port is always "COM2".
                            If Not String.IsNullOrEmpty(Parameter.Verbindung.Funk_Linknummer) AndAlso _
                                    Globale_Objekte.Schnittstelle_Funk.Öffnen(CInt(Parameter.Verbindung.Funk_Linknummer), "COM2", Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15.NativeMethods.RadioTransceiverModeT.WithoutHandshakingCS) Then
                                Schnittstelle_wurde_geöffnet = True
                                _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                Return True
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            If Flushbuffer_falls_offen Then
                                Globale_Objekte.Schnittstelle_Funk.FlushBuffer()
                            End If
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            ' With no LongRange device configured, the user gets a modal message
                            ' and no connection is attempted. The box blocks the calling thread
                            ' until it is closed.
                            If Parameter.Verbindung.ALRINOR_LongRange_Bluetooth_Device = String.Empty Then
                                Messagebox_mit_Standardbuttons_anzeigen("Bitte suchen Sie zunächst in den Projekteinstellungen unter 'Schnittstelle' -> 'konfigurieren' nach dem Tachymeter, zu dem die Verbindung per LongRange-Bluetooth aufgebaut werden soll!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            Else
                                If Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Öffnen(Parameter.Verbindung.ALRINOR_LongRange_Bluetooth_Device, Parameter.ParentForm) Then
                                    Schnittstelle_wurde_geöffnet = True
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                    Return True
                                Else
                                    Messagebox_mit_Standardbuttons_anzeigen("Verbindung konnte nicht aufgebaut werden!" & Environment.NewLine & Environment.NewLine & "Bitte überprüfen Sie die Einstellungen bzw. starten beide Geräte einmal neu.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                    Return False
                                End If
                            End If
                        Else
                            Return True
                        End If

                    ' USB without the TPSDK driver opens nothing and falls through to the final
                    ' Return False.
                    Case Parameter.Verbindung.eVerbindungsart.USB
                End Select
            Else
                'Einsatz des Trimble-TPSDK-Treibers
                If Trimble_TPSDK Is Nothing Then
                    ' The TPSDK wrapper is created lazily on the first open and dropped again on
                    ' close. The cast requires this instance to be a Trimble_TPSDK_Tachymeter;
                    ' otherwise the exception is logged and the call returns False.
                    Trimble_TPSDK = New Tachymeter_Trimble_TPSDK(CType(Me, Trimble_TPSDK_Tachymeter))
                End If

                'wenn die Schnittstelle bereits geöffnet war, aber der Treiber schon geschlossen ist
                'alles zurücksetzen in diesem Fall!
                If Schnittstelle_wurde_geöffnet AndAlso Trimble_TPSDK.Verbindungsstatus() <> Trimble.Ssi.Connection.ConnectionState.Open Then
                    Trimble_TPSDK.TachymeterVerbindung_schließen()
                    Schnittstelle_wurde_geöffnet = False
                End If

                Select Case Parameter.Verbindung.Verbindungsart
                    ' USB and serial share one path. Only the connection type differs, and only
                    ' these two pass the COM port.
                    Case Parameter.Verbindung.eVerbindungsart.USB, Parameter.Verbindung.eVerbindungsart.seriell
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            If Trimble_TPSDK.Tachymetertreiber_initialisieren(Trimble_TPSDK_DLL, _
                                                           If(Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.USB, _
                                                              Trimble.Ssi.Connection.ConnectionType.AutomaticUsb, _
                                                              Trimble.Ssi.Connection.ConnectionType.DirectSerial), _
                                                           Parameter.Verbindung.COM_Port) Then
                                If Trimble_TPSDK.TachymeterVerbindung_öffnen() Then
                                    Schnittstelle_wurde_geöffnet = True
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                    Return True
                                Else
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                    Return False
                                End If
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.Bluetooth, Parameter.Verbindung.eVerbindungsart.Funk
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            If Trimble_TPSDK.Tachymetertreiber_initialisieren(Trimble_TPSDK_DLL, _
                                                           If(Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.Bluetooth, _
                                                              Trimble.Ssi.Connection.ConnectionType.Bluetooth, _
                                                              Trimble.Ssi.Connection.ConnectionType.GeoTransmitterClik10), _
                                                           "") Then
                                If Trimble_TPSDK.TachymeterVerbindung_öffnen() Then
                                    Schnittstelle_wurde_geöffnet = True
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                    Return True
                                Else
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                    Return False
                                End If
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            Return True
                        End If

                    Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                        If Not Schnittstelle_wurde_geöffnet Then
                            Statusmeldung(eStatusmeldung.Schnittstelle_Öffnen)
                            If Trimble_TPSDK.Tachymetertreiber_initialisieren(Trimble_TPSDK_DLL, _
                                                           Trimble.Ssi.Connection.ConnectionType.TcpIP, _
                                                           "") Then
                                If Trimble_TPSDK.TachymeterVerbindung_öffnen() Then
                                    Schnittstelle_wurde_geöffnet = True
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                                    Return True
                                Else
                                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                    Return False
                                End If
                            Else
                                _SchnittstellenManager_empfange_Daten_letzter_Status = False
                                Return False
                            End If
                        Else
                            Return True
                        End If

                End Select
            End If
        Catch ex As Exception
            ' A ThreadAbortException is not logged. The runtime raises it again at the end of the
            ' Catch anyway.
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Öffnen / Prüfen der Verbindung!", False)
            End If
        Finally
            ' The status text is cleared on every path, including early Returns and exceptions.
            Statusmeldung(eStatusmeldung.leer)
        End Try
        ' This is reached only for USB without TPSDK, for connection kinds that no case handles,
        ' or after a caught exception.
        Return False
    End Function

    ''' <summary>
    ''' schliesst die offene Alrinor Verbindung und setzt initialisiert auf false
    ''' </summary>
    Public Sub SchnittstellenManager_schließen()
        Try
            If Not Trimble_TPSDK_Treiber Then
                Select Case Parameter.Verbindung.Verbindungsart
                    Case Parameter.Verbindung.eVerbindungsart.seriell
                        Globale_Objekte.Schnittstelle_Seriell.Schließen()
                    Case Parameter.Verbindung.eVerbindungsart.Bluetooth
                        _Schnittstelle_Bluetooth.Schließen()
                    Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                        Globale_Objekte.Schnittstelle_TCP_IP.Schließen()
                    Case Parameter.Verbindung.eVerbindungsart.Funk
                        Globale_Objekte.Schnittstelle_Funk.Schließen()
                    Case Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                        Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Schließen()
                    ' Without TPSDK, a USB link is never closed here. The flag is still cleared
                    ' below.
                    Case Parameter.Verbindung.eVerbindungsart.USB
                        'die Verbindung bei USB bleibt offen!
                End Select
            Else
                'Einsatz des Trimble-TPSDK-Treibers
                If Not Trimble_TPSDK Is Nothing Then
                    ' The wrapper is discarded after closing, so the next open builds a new one
                    ' and initializes the driver again.
                    Trimble_TPSDK.TachymeterVerbindung_schließen()
                    Trimble_TPSDK = Nothing
                End If
            End If
        Catch ex As Exception
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Schließen / Zurücksetzen der Verbindung!", False)
            End If
        End Try
        ' The flag is cleared even if closing threw, and also for USB. The next open therefore
        ' always attempts a full connect.
        Schnittstelle_wurde_geöffnet = False
    End Sub
#End Region

    ''' <summary>
    ''' Überprüft ob die Verbindung eröffnet wurde
    ''' </summary>
    ''' <returns>"wurde_geöffnet"</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function SchnittstellenManager_Verbindung_wurde_initialisiert() As Boolean
        ' This reports only the flag. A Bluetooth link can already be closed while this still
        ' returns True.
        Return Schnittstelle_wurde_geöffnet
    End Function

#Region "Senden"
    ''' <summary>
    ''' Sendet die Daten auf die Schnittstelle
    ''' </summary>
    ''' <param name="Daten">Sendedaten als byte-array</param>
    ''' <param name="Timeout">länge des Wartevorgangs in Millisekunden default 5000</param>
    ''' <returns>
    ''' True bei Erfolg / False bei Misserfolg (Timeout)
    ''' </returns>
    ''' <remarks></remarks>
    Public Function SchnittstellenManager_sende_Daten(ByVal Daten() As Byte, Optional ByVal Timeout As Integer = 5000) As Boolean
        'standard Timeout = 5000
        Return SchnittstellenManager_sende_Daten(ByteArrayToString(Daten), Timeout)
    End Function

    ''' <summary>
    ''' "übergibt" den String an die offene Schnittstelle und sendet ihn
    ''' </summary>
    ''' <param name="Daten">Sendedaten als Text</param>
    ''' <param name="Timeout">Timeout default 5000 Millisekunden</param>
    ''' <returns>
    ''' True bei Erfolg / False bei Fehler oder Mißerfolg (Timeout)
    ''' </returns>
    ''' <remarks></remarks>
    Public Function SchnittstellenManager_sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = 5000) As Boolean
        'standard Timeout = 5000
        If Logdatei_ausgeben Then
            ' The text is logged before sending, so it shows up in the log even when the
            ' connection kind is unknown and the send returns False.
            Logdatei_Ausgabe("sende '" & Daten & "'")
        End If

        Select Case Parameter.Verbindung.Verbindungsart
            Case Parameter.Verbindung.eVerbindungsart.seriell
                Return Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(Daten, Timeout)
            Case Parameter.Verbindung.eVerbindungsart.Bluetooth
                ' Before every send on Bluetooth, radio and LongRange Bluetooth, the link is
                ' reopened if needed, so a link closed by an earlier failure reconnects by itself.
                ' Serial and TCP/IP are not reopened here. False means no buffered data is flushed
                ' on an open link.
                SchnittstellenManager_Öffnen(False)
                If _Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout) Then
                    Return True
                Else
                    ' A failed send closes the whole manager and clears
                    ' Schnittstelle_wurde_geöffnet. The next send or receive then opens the link
                    ' again from scratch.
                    SchnittstellenManager_schließen()
                    Return False
                End If
            Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                Return Globale_Objekte.Schnittstelle_TCP_IP.Sende_Daten(Daten, Timeout)
            Case Parameter.Verbindung.eVerbindungsart.Funk
                SchnittstellenManager_Öffnen(False)
                If Globale_Objekte.Schnittstelle_Funk.Sende_Daten(Daten, Timeout) Then
                    Return True
                Else
                    'Schnittstelle schließen, da kein Ankommen der Daten möglich -> neusynchronisieren erzwingen
                    SchnittstellenManager_schließen()
                    Return False
                End If
            Case Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                SchnittstellenManager_Öffnen(False)
                If Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Sende_Daten(Daten, Timeout) Then
                    Return True
                Else
                    'Schnittstelle schließen, da kein Ankommen der Daten möglich -> neusynchronisieren erzwingen
                    SchnittstellenManager_schließen()
                    Return False
                End If
            Case Else
                ' USB and the TPSDK connection are not handled here. Sending through the manager
                ' returns False for them.
                Return False
        End Select
    End Function
#End Region

#Region "Empfangen"
    ''' <summary>
    ''' gibt an, ob die letzte Messung auf das cancel_flag gewartet hat
    ''' wird überprüft, ob die Schnittstelle geschlossen werden muss, um die Buffer zu löschen
    ''' </summary>
    ''' <returns>treu, wenn beim letzen Empfangen auf das cancel_flag gewartet wurde</returns>
    ''' <remarks>wird überprüft, ob die Schnittstelle geschlossen werden muss, um die Buffer zu löschen</remarks>
    Public ReadOnly Property SchnittstellenManager_empfange_Daten_letzter_Status() As Boolean
        Get
            ' This starts as True and is updated by every open attempt and by every receive that
            ' reaches an interface. Sending never changes it.
            Return _SchnittstellenManager_empfange_Daten_letzter_Status
        End Get
    End Property

    ''' <summary>
    ''' gibt die empfangenen Daten als Byte-array zurück
    ''' </summary>
    ''' <param name="Daten">byte-array in welchen die Daten übergeben werden!</param>
    ''' <param name="Endzeichen">Endzeichen des Befehles</param>
    ''' <param name="Timeout">Wartezeit in Millisekunden, bis zu welcher das Endzeichen (mit oder ohne Prompt) fehlschlägt default=-1  ->  entspricht 30 Sekunden</param>
    ''' <param name="GEOCOM_Binary_FTR"></param>
    ''' <returns>bei Erfolg true ansonsten false</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function SchnittstellenManager_empfange_Daten(ByRef Daten() As Byte, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1, Optional ByVal GEOCOM_Binary_FTR As Boolean = False) As Boolean
        '- Die Bytes werden solange in den Buffer geschrieben, bis ein Timeout festgestellt wird,
        'das unwiederbringliche Zeichen empfangen wird oder der unwiederbringliche Abschluss (String, 
        'bzw. Endzeichen) empfangen wurde, bzw. die Max. Bytes erreicht wurden.

        'ohne Übergabe eines Endzeichen, wird bis zum 13er Byte empfangen
        'ohne Timeout und default-Wert=30s Timeout soll immer verwendet werden, 
        'Timeout=0 nimmt den gerätespzifischen Timeout aus den Parameter
        Dim daten_str As String = String.Empty

        ' This flag is Shared, so it applies to every instance for as long as this call runs. It
        ' is reset in Finally even if receiving throws.
        Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth.GEOCOM_Binary_FTR = GEOCOM_Binary_FTR
        Try
            ' The result is assigned to the function name. If the string receive throws, the
            ' exception is rethrown and Daten stays unchanged.
            SchnittstellenManager_empfange_Daten = SchnittstellenManager_empfange_Daten(daten_str, Endzeichen, Timeout)
            Daten = StringToByteArray(daten_str)
        Catch ex As Exception
            Throw
        Finally
            Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth.GEOCOM_Binary_FTR = False
        End Try
    End Function

    Protected Property SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen() As Boolean
        Get
            Return _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen
        End Get
        Set(ByVal Value As Boolean)
            _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen = Value
        End Set
    End Property
    Private _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen As Boolean = False
    ''' <summary>
    ''' gibt die empfangenen Daten als String zurück
    ''' </summary>
    ''' <param name="Daten">String, in welchen die Daten übergeben werden!</param>
    ''' <param name="Endzeichen">Endzeichen des Befehls</param>
    ''' <param name="Timeout">Wartezeit in Millisekunden, bis zu welcher das Endzeichen (mit oder ohne Prompt) fehlschlägt (Ohne Angabe = Device-TimeOut, Mit Angabe = HyperTerminal-TimeOut)</param>
    ''' <returns>bei Erfolg true ansonsten false</returns>
    ''' <remarks>
    ''' ohne Übergabe eines Endzeichen wird bis zum 13er Byte empfangen
    ''' ohne Timeout and default-Wert=30s Timeout soll immer verwnedet werden,
    ''' Timeout=0 nimmt TimeOut aus den ParameterDKn
    ''' </remarks>
    Public Function SchnittstellenManager_empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Select Case Parameter.Verbindung.Verbindungsart
            Case Parameter.Verbindung.eVerbindungsart.seriell
                ' Serial and TCP/IP never close the link on a failed receive, and they log
                ' whatever arrived in both cases.
                _SchnittstellenManager_empfange_Daten_letzter_Status = Globale_Objekte.Schnittstelle_Seriell.Empfange_Daten(Daten, Endzeichen, Timeout, True)
                Logdatei_Ausgabe("empfange '" & Daten & "'")
                Return _SchnittstellenManager_empfange_Daten_letzter_Status
            Case Parameter.Verbindung.eVerbindungsart.Bluetooth
                ' The link is reopened with False so that no flush happens. For radio, a flush on
                ' an already open link would throw away the reply that arrived after the preceding
                ' send.
                SchnittstellenManager_Öffnen(False)
                If _Schnittstelle_Bluetooth.Empfange_Daten(Daten, Endzeichen, Timeout) Then
                    Logdatei_Ausgabe("empfange '" & Daten & "'")
                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                    Return True
                Else
                    Logdatei_Ausgabe("FEHLER beim Empfangen!")
                    ' This is False by default, so a failed receive drops the link. Subclasses set
                    ' it to True when a failed receive must leave the link open.
                    If Not _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen Then
                        ' This closes only the Bluetooth object, not the whole manager, so
                        ' Schnittstelle_wurde_geöffnet stays True. The next open notices the
                        ' closed object through its own state check and reconnects.
                        _Schnittstelle_Bluetooth.Schließen()
                    End If
                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                    Return False
                End If
            Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                _SchnittstellenManager_empfange_Daten_letzter_Status = Globale_Objekte.Schnittstelle_TCP_IP.Empfange_Daten(Daten, Endzeichen, Timeout)
                Logdatei_Ausgabe("empfange '" & Daten & "'")
                Return _SchnittstellenManager_empfange_Daten_letzter_Status
            Case Parameter.Verbindung.eVerbindungsart.Funk
                SchnittstellenManager_Öffnen(False)
                If Globale_Objekte.Schnittstelle_Funk.Empfange_Daten(Daten, Endzeichen, Timeout) Then
                    Logdatei_Ausgabe("empfange '" & Daten & "'")
                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                    Return True
                Else
                    Logdatei_Ausgabe("FEHLER beim Empfangen!")
                    If Not _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen Then
                        ' For radio and LongRange, the whole manager is closed. That clears the
                        ' opened flag, so the next send or receive reconnects with a fresh link.
                        SchnittstellenManager_schließen()
                    End If
                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                    Return False
                End If
            Case Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                SchnittstellenManager_Öffnen(False)
                If Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Empfange_Daten(Daten, Endzeichen, Timeout) Then
                    Logdatei_Ausgabe("empfange '" & Daten & "'")
                    _SchnittstellenManager_empfange_Daten_letzter_Status = True
                    Return True
                Else
                    Logdatei_Ausgabe("FEHLER beim Empfangen!")
                    If Not _SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen Then
                        SchnittstellenManager_schließen()
                    End If
                    _SchnittstellenManager_empfange_Daten_letzter_Status = False
                    Return False
                End If
            Case Else
                ' Connection kinds not handled here return False without updating the last receive
                ' status.
                Return False
        End Select
    End Function

    ''' <summary>
    ''' leert die Pufferspeicher der Schnittstelle
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SchnittstellenManager_FlushBuffer()
        ' USB and TPSDK connections have no buffer here, so nothing is flushed for them.
        Select Case Parameter.Verbindung.Verbindungsart
            Case Parameter.Verbindung.eVerbindungsart.seriell
                Globale_Objekte.Schnittstelle_Seriell.FlushBuffer()
            Case Parameter.Verbindung.eVerbindungsart.Bluetooth
                _Schnittstelle_Bluetooth.FlushBuffer()
            Case Parameter.Verbindung.eVerbindungsart.TCP_IP
                Globale_Objekte.Schnittstelle_TCP_IP.FlushBuffer()
            Case Parameter.Verbindung.eVerbindungsart.Funk
                Globale_Objekte.Schnittstelle_Funk.FlushBuffer()
            Case Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.FlushBuffer()
        End Select
    End Sub
#End Region
#End Region

#Region "statische Methoden zur Tachymeterauswahl"
    ''' <summary>
    ''' gibt die gewählte Verbindungsart aus den Parametern zurück
    ''' </summary>
    ''' <returns>gewählte Verbindungsart aus den Parametern</returns>
    ''' <remarks></remarks>
    Public Shared Function Verbindungsart() As Parameter.Verbindung.eVerbindungsart
        Return Parameter.Verbindung.Verbindungsart()
    End Function

    Public Function Verbindungsart_unterstützt_GEOCOM_Binary_FTR() As Boolean
        ' Binary GEOCOM transfer is offered only over Bluetooth and LongRange Bluetooth. Every
        ' other connection kind returns False.
        Select Case Verbindungsart()
            Case Parameter.Verbindung.eVerbindungsart.Bluetooth, _
                 Parameter.Verbindung.eVerbindungsart.ALRINOR_LongRangeBT
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' gibt den Namen des übergebenen Tachymetertyps zurück
    ''' </summary>
    ''' <param name="Tachymetertyp">Tachyemtertyp</param>
    ''' <returns>gefundener Tachymetername anhand des übergebenen Typs</returns>
    ''' <remarks></remarks>
    Public Shared Function getTachymetername(ByVal Tachymetertyp As eTachymetertypen) As String
        ' Each name comes from the driver's Shared Tachymetername. getTachymetertreiber relies on
        ' these names to find the driver class.
        Select Case Tachymetertyp
            Case eTachymetertypen.manuelle_Eingabe
                Return "manuelle Eingabe"
            Case eTachymetertypen.Geodimeter
                Return Geodimeter.Tachymetername
            Case eTachymetertypen.GeoMax_Zoom_30_35
                Return GeoMax_Zoom_30_35.Tachymetername
            Case eTachymetertypen.Alrinor_TC1x00
                Return Alrinor_TC1x00.Tachymetername
            Case eTachymetertypen.Alrinor_TCx00_1x10
                Return Alrinor_TCx00_1x10.Tachymetername
            Case eTachymetertypen.Alrinor_TDI
                Return Alrinor_TDI.Tachymetername
            Case eTachymetertypen.Alrinor_TPS_1100_Serie
                Return Alrinor_TPS_1100.Tachymetername
            Case eTachymetertypen.Alrinor_TPS_1200_Serie
                Return Alrinor_TPS_1200.Tachymetername
            Case eTachymetertypen.Alrinor_TPS_TS_extFunk
                Return Alrinor_TPS_TS_extFunk.Tachymetername
            Case eTachymetertypen.Alrinor_TPS_TS_RadioHandle
                Return Alrinor_TPS_TS_RadioHandle.Tachymetername
            Case eTachymetertypen.Alrinor_TS_onboard
                Return Alrinor_TS_onboard.Tachymetername
            Case eTachymetertypen.Nikon_DTM_A_Serie
                Return Nikon_DTM_A.Tachymetername
            Case eTachymetertypen.Sokkia_Set_AB
                Return Sokkia_Set_AB.Tachymetername
            Case eTachymetertypen.Sokkia_Set_C
                Return Sokkia_Set_C.Tachymetername
            Case eTachymetertypen.Sokkia_Set_F
                Return Sokkia_Set_F.Tachymetername
            Case eTachymetertypen.Sokkia_DX_IX
                Return Sokkia_DX.Tachymetername
            Case eTachymetertypen.Sokkia_IX_Robotik
                Return Sokkia_IX_Robotik.Tachymetername
            Case eTachymetertypen.Sokkia_IX_Robotik_mit_RC
                Return Sokkia_IX_Robotik_mit_RC.Tachymetername
            Case eTachymetertypen.Stonex_R9
                Return Stonex_R9.Tachymetername
            Case eTachymetertypen.SELVATRO_CTS
                Return SELVATRO_CTS.Tachymetername
            Case eTachymetertypen.SELVATRO_GTS
                Return SELVATRO_GTS.Tachymetername
            Case eTachymetertypen.SELVATRO_GTS_3B
                Return SELVATRO_GTS_3B.Tachymetername
            Case eTachymetertypen.SELVATRO_GPT9000
                Return SELVATRO_GPT9000.Tachymetername
            Case eTachymetertypen.SELVATRO_GPT9000_mit_RC
                Return Selvatro_GPT9000_mit_RC.Tachymetername
            Case eTachymetertypen.SELVATRO_PS
                Return SELVATRO_PS.Tachymetername
            Case eTachymetertypen.TRIMBLE_5600
                Return Trimble_5600.Tachymetername
            Case eTachymetertypen.TRIMBLE_Focus30
                Return Trimble_Focus30.Tachymetername
            Case eTachymetertypen.TRIMBLE_M3
                Return Trimble_M3.Tachymetername
            Case eTachymetertypen.TRIMBLE_Mock
                Return Trimble_MOCK.Tachymetername
            Case eTachymetertypen.TRIMBLE_SSeries
                Return Trimble_SSeries.Tachymetername
            Case eTachymetertypen.Zeiss_CS_Serie
                Return Zeiss_CS.Tachymetername
            Case eTachymetertypen.Zeiss_ELTA
                Return Zeiss_ELTA.Tachymetername
            Case eTachymetertypen.Zeiss_RecELTA
                Return Zeiss_RecELTA.Tachymetername
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' instanziert einen Tachymetertreiber mit Hilfe des übergebenen Tachymetertyps
    ''' </summary>
    ''' <param name="Tachymetertyp">Typ des zu exakten Treibers</param>
    ''' <returns>instanzierter Tachymetertreiber</returns>
    ''' <remarks></remarks>
    Public Shared Function getTachymetertreiber(ByVal Tachymetertyp As eTachymetertypen) As Tachymeter_Basis
        ' The lookup goes through the display name. manuelle_Eingabe maps to "manuelle Eingabe",
        ' which no driver name matches, so it returns Nothing.
        Return getTachymetertreiber(getTachymetername(Tachymetertyp))
    End Function

    ''' <summary>
    ''' instanziert einen Tachymetertreiber mit Hilfe des übergebenen Tachymeternames
    ''' eindeutige Eindeutigkeit nicht gegeben
    ''' dte1 gesondert möglich !!! (kannn selbe Chiffern wie Alrinor_TCA1xxx und Alrinor_TPS_1100_Serie beinhalten!)
    ''' </summary>
    ''' <param name="Tachymetername">Name der zu verwendenden Anzielhilfe</param>
    ''' <returns>instanzierter Tachymetertreiber</returns>
    Public Shared Function getTachymetertreiber(ByVal Tachymetername As String) As Tachymeter_Basis
        ' The names are compared as strings in this order and the first match wins. If two drivers
        ' report the same Tachymetername, the earlier case is always returned. Unknown or empty
        ' names return Nothing.
        Select Case Tachymetername
            Case getTachymetername(eTachymetertypen.Geodimeter)
                Return New Geodimeter
            Case getTachymetername(eTachymetertypen.GeoMax_Zoom_30_35)
                Return New GeoMax_Zoom_30_35
            Case getTachymetername(eTachymetertypen.Alrinor_TC1x00)
                Return New Alrinor_TC1x00
            Case getTachymetername(eTachymetertypen.Alrinor_TCx00_1x10)
                Return New Alrinor_TCx00_1x10
            Case getTachymetername(eTachymetertypen.Alrinor_TDI)
                Return New Alrinor_TDI
            Case getTachymetername(eTachymetertypen.Alrinor_TPS_1100_Serie)
                Return New Alrinor_TPS_1100
            Case getTachymetername(eTachymetertypen.Alrinor_TPS_1200_Serie)
                Return New Alrinor_TPS_1200
            Case getTachymetername(eTachymetertypen.Alrinor_TPS_TS_extFunk)
                Return New Alrinor_TPS_TS_extFunk
            Case getTachymetername(eTachymetertypen.Alrinor_TPS_TS_RadioHandle)
                Return New Alrinor_TPS_TS_RadioHandle
            Case getTachymetername(eTachymetertypen.Alrinor_TS_onboard)
                Return New Alrinor_TS_onboard
            Case getTachymetername(eTachymetertypen.Nikon_DTM_A_Serie)
                Return New Nikon_DTM_A
            Case getTachymetername(eTachymetertypen.Sokkia_Set_AB)
                Return New Sokkia_Set_AB
            Case getTachymetername(eTachymetertypen.Sokkia_Set_C)
                Return New Sokkia_Set_C
            Case getTachymetername(eTachymetertypen.Sokkia_Set_F)
                Return New Sokkia_Set_F
            Case getTachymetername(eTachymetertypen.Sokkia_DX_IX)
                Return New Sokkia_DX
            Case getTachymetername(eTachymetertypen.Sokkia_IX_Robotik)
                Return New Sokkia_IX_Robotik
            Case getTachymetername(eTachymetertypen.Sokkia_IX_Robotik_mit_RC)
                Return New Sokkia_IX_Robotik_mit_RC
            Case getTachymetername(eTachymetertypen.Stonex_R9)
                Return New Stonex_R9
            Case getTachymetername(eTachymetertypen.SELVATRO_CTS)
                Return New SELVATRO_CTS
            Case getTachymetername(eTachymetertypen.SELVATRO_GTS)
                Return New SELVATRO_GTS
            Case getTachymetername(eTachymetertypen.SELVATRO_GTS_3B)
                Return New SELVATRO_GTS_3B
            Case getTachymetername(eTachymetertypen.SELVATRO_GPT9000)
                Return New SELVATRO_GPT9000
            Case getTachymetername(eTachymetertypen.SELVATRO_GPT9000_mit_RC)
                Return New Selvatro_GPT9000_mit_RC
            Case getTachymetername(eTachymetertypen.SELVATRO_PS)
                Return New SELVATRO_PS
            Case getTachymetername(eTachymetertypen.TRIMBLE_5600)
                Return New Trimble_5600
            Case getTachymetername(eTachymetertypen.TRIMBLE_Focus30)
                Return New Trimble_Focus30
            Case getTachymetername(eTachymetertypen.TRIMBLE_M3)
                Return New Trimble_M3
            Case getTachymetername(eTachymetertypen.TRIMBLE_Mock)
                Return New Trimble_MOCK
            Case getTachymetername(eTachymetertypen.TRIMBLE_SSeries)
                Return New Trimble_SSeries
            Case getTachymetername(eTachymetertypen.Zeiss_CS_Serie)
                Return New Zeiss_CS
            Case getTachymetername(eTachymetertypen.Zeiss_ELTA)
                Return New Zeiss_ELTA
            Case getTachymetername(eTachymetertypen.Zeiss_RecELTA)
                Return New Zeiss_RecELTA
            Case Else
                Return Nothing
        End Select
    End Function
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' gibt die Tachymeternummer zurück
    ''' </summary>
    ''' <returns>Tachymeternummer</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tachymeternummer() As Integer
        Get
            Return Tachynummer
        End Get
    End Property

    ''' <summary>
    ''' gibt die Tachymetername namen zurück
    ''' </summary>
    ''' <returns>Tachymetername</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tachymetername() As String
        Get
            Return Tachyname
        End Get
    End Property

    ''' <summary>
    ''' gibt den Tachymetertyp zurück
    ''' </summary>
    ''' <returns>Tachymetertyp</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tachymetertyp() As eTachymetertypen
        Get
            Return Tachytyp
        End Get
    End Property

    ''' <summary>
    ''' gibt an, ob ein Trimble-Tachymeter über Trimble_TPSDK-Treiber angesteuert wird
    ''' </summary>
    ''' <value>true -> ja / false -> nein</value>
    ''' <returns>true wenn der Treiber verwendet wird / ansonsten false</returns>
    ''' <remarks>wird beim Instanzieren innerhalb von Tachymeter_Trimble_TPSDK gesetzt
    ''' diese Eigenschaft darf von außen nicht verändert werden!</remarks>
    Public ReadOnly Property ist_Trimble_TPSDK_Treiber() As Boolean
        Get
            Return Trimble_TPSDK_Treiber
        End Get
    End Property
#End Region

    ''' <summary>
    ''' This is Shared and writes to the global status line. eStatusmeldung.leer and unknown values
    ''' clear the text.
    ''' </summary>
    Protected Shared Sub Statusmeldung(ByVal Status As eStatusmeldung)
        Dim txt As String = String.Empty
        Select Case Status
            Case eStatusmeldung.leer
                txt = String.Empty

            Case eStatusmeldung.Schnittstelle_Öffnen
                txt = "Schnittstelle öffnen..."

            Case eStatusmeldung.Prisma_suchen
                txt = "Prisma suchen..."

            Case eStatusmeldung.Messung_erfolgt
                txt = "Messung erfolgt..."
            Case eStatusmeldung.Punkt_anfahren
                txt = "Punkt anfahren..."

        End Select

        NorbeTia.Basis.Funktionen.StatusMeldung(txt)
    End Sub
End Class
