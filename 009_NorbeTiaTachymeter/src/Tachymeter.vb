' Drivers for total stations built on Tachymeter_Basis, in three groups. Several sealed subclasses
' of Trimble_TPSDK_Tachymeter only set a type, a number, a name, a driver DLL file name and
' capability flags. The abstract Trimble_TPSDK_Tachymeter forwards most operations to the
' Trimble_TPSDK object, after SchnittstellenManager_Öffnen(True) has succeeded. Three serial-port
' drivers send text commands and cut values out of fixed character positions in the reply. Angle
' reads and tracking updates run on background threads and pass results through private fields,
' while the caller's thread polls them with DoEvents.
Imports System.Threading
Imports System.Windows.Forms.Application
Imports Trimble.Ssi.Core
Imports Trimble.Ssi.Connection
Imports Trimble.Ssi.DriverManagement
Imports Trimble.Ssi.Interfaces.TotalStation
Imports Trimble.Ssi.Interfaces
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen


#Region "Tachymetertreiber"

''' <summary>
''' Test configuration of the SDK driver with type number 301. Most flags are True, so the
''' capability-dependent paths of the base class can be exercised.
''' </summary>
Public NotInheritable Class Trimble_MOCK : Inherits Trimble_TPSDK_Tachymeter
    ''' <summary>
    ''' Public Shared, so the name can be read without creating an instance; the constructor copies
    ''' it into Tachyname.
    ''' </summary>
    Public Shared Tachymetername As String = "TRIMBLE Test"

    Public Sub New()
        ' The base constructors run first, so every flag assigned below overrides the defaults set
        ' by Tachymeter_Basis and Trimble_TPSDK_Tachymeter.
        MyBase.new()

        Tachytyp = eTachymetertypen.TRIMBLE_Mock : Tachynummer = 301
        unterstützt_Anfahren_lokal = True : Tachyname = Tachymetername
        ' Driver assembly file name for this model. The sealed subclasses differ only in this
        ' value, their type, number and name, and their capability flags.
        Trimble_TPSDK_DLL = "Trimble.Ssi.Driver.MockTotalStation.dll"

        ' Tryout...
        unterstützt_Telemetrie_lokal = True
        unterstützt_Anfahren_lokal = True
        ' ATR automation is set to False in all five SDK-based models.
        unterstützt_ATR_Automatik_lokal = False
        unterstützt_Auto_einloggen_lokal = True
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = True
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = True
        unterstützt_Trackingmodus_lokal = True
        unterstützt_Messmodus_Genauigkeit_lokal = True
    End Sub
End Class

''' <summary>
''' Type number 302. The flags match the test configuration, except that the tracklight is reported
''' as unsupported.
''' </summary>
Public NotInheritable Class Trimble_SSeries : Inherits Trimble_TPSDK_Tachymeter
    Public Shared Tachymetername As String = "TRIMBLE S-Serie"

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.TRIMBLE_SSeries : Tachynummer = 302
        Tachyname = Tachymetername
        Trimble_TPSDK_DLL = "Trimble.Ssi.Driver.SSeries.dll"

        ' Tryout...
        unterstützt_Telemetrie_lokal = True
        unterstützt_Anfahren_lokal = True
        unterstützt_ATR_Automatik_lokal = False
        unterstützt_Auto_einloggen_lokal = True
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = False
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = True
        unterstützt_Trackingmodus_lokal = True
        unterstützt_Messmodus_Genauigkeit_lokal = True
    End Sub
End Class

''' <summary>
''' Type number 303. unterstützt_Trackingmodus_lokal is not assigned here, so it keeps the inherited
''' default that I_Messung_im_Trackingmodus reads.
''' </summary>
Public NotInheritable Class Trimble_Focus30 : Inherits Trimble_TPSDK_Tachymeter
    Public Shared Tachymetername As String = "TRIMBLE Focus 30"

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.TRIMBLE_Focus30 : Tachynummer = 303
        Tachyname = Tachymetername
        Trimble_TPSDK_DLL = "Trimble.Ssi.Driver.Focus30.dll"
        unterstützt_Telemetrie_lokal = False
        unterstützt_Anfahren_lokal = True
        unterstützt_ATR_Automatik_lokal = False
        unterstützt_Auto_einloggen_lokal = False
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = False
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = True
        unterstützt_Messmodus_Genauigkeit_lokal = True
    End Sub

End Class

''' <summary>
''' Type number 304. It has the same flags as the S series, except that automatic prism login is
''' off.
''' </summary>
Public NotInheritable Class Trimble_5600 : Inherits Trimble_TPSDK_Tachymeter
    Public Shared Tachymetername As String = "TRIMBLE 5600"

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.TRIMBLE_5600 : Tachynummer = 304
        Tachyname = Tachymetername
        Trimble_TPSDK_DLL = "Trimble.Ssi.Driver.5600.dll"
        unterstützt_Telemetrie_lokal = False
        unterstützt_Anfahren_lokal = True
        unterstützt_ATR_Automatik_lokal = False
        unterstützt_Auto_einloggen_lokal = False
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = False
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = True
        unterstützt_Trackingmodus_lokal = True
        unterstützt_Messmodus_Genauigkeit_lokal = True
    End Sub
End Class

''' <summary>
''' Type number 305. It has the fewest capabilities of the SDK models, and
''' unterstützt_Trackingmodus_lokal is also left at its inherited default.
''' </summary>
Public NotInheritable Class Trimble_M3 : Inherits Trimble_TPSDK_Tachymeter
    Public Shared Tachymetername As String = "TRIMBLE M3"

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.TRIMBLE_M3 : Tachynummer = 305
        Tachyname = Tachymetername
        Trimble_TPSDK_DLL = "Trimble.Ssi.Driver.M3.dll"
        unterstützt_Telemetrie_lokal = False
        unterstützt_Anfahren_lokal = False 'Anfahren_lokal über Tastenkombinationen möglich !
        unterstützt_ATR_Automatik_lokal = False
        unterstützt_Auto_einloggen_lokal = False
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = False
        unterstützt_Prisma_einloggen_lokal = False
        unterstützt_Tracklight_lokal = True
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = False
        unterstützt_Messmodus_Genauigkeit_lokal = True
    End Sub
End Class

''' <summary>
''' Common base of the SDK-driven instruments. Each public operation first gates on
''' SchnittstellenManager_Öffnen(True) and returns a failure value (-1, False, 0.0 or an empty
''' string) when the gate fails. The exceptions are Messung_abbrechen and ist_verbunden, which only
''' check Trimble_TPSDK for Nothing.
''' </summary>
Public MustInherit Class Trimble_TPSDK_Tachymeter : Inherits Tachymeter_Basis

#Region "Eigenschaften TPSDK-Tachymeter"

    ''' <summary>
    ''' These four fields are the only channel between Richtung_und_Zenitwinkel_messen and its
    ''' worker thread: the worker writes them, the caller polls them.
    ''' </summary>
    Private _Erfolg_THREAD As Boolean
    Private _Richtung_THREAD As Double
    Private _Zenit_THREAD As Double
    Private _THREAD_abgeschlossen As Boolean
    ''' <summary>
    ''' Guards idempotent switching in Trackingmodus_einschalten and Trackingmodus_ausschalten, and
    ''' is the loop condition of the Trackingmodus worker thread.
    ''' </summary>
    Private _Trackingmodus_aktiv As Boolean = False

    ''' <summary>
    ''' The last two members are aliases: Messmodus_praezise_messen equals Standard (0) and
    ''' Messmodus_standard_messen equals Schnell (1). The enum therefore has only four distinct
    ''' values, 0 to 3.
    ''' </summary>
    Enum Messmodus_Genauigkeit_mögliche_Werte
        Standard = 0
        Schnell = 1
        [Tracking] = 2
        Messmodus_unbekannt = 3
        Messmodus_praezise_messen = Standard
        Messmodus_standard_messen = Schnell
    End Enum
    ''' <summary>
    ''' Starts at Standard and changes only through initialisiere_Messmodus_Genauigkeit.
    ''' </summary>
    Private _Messmodus_Genauigkeit As Messmodus_Genauigkeit_mögliche_Werte = Messmodus_Genauigkeit_mögliche_Werte.Standard
    ''' <summary>
    ''' False unless a subclass constructor sets it; it is exposed through
    ''' unterstützt_Messmodus_Genauigkeit.
    ''' </summary>
    Protected unterstützt_Messmodus_Genauigkeit_lokal As Boolean = False

#End Region

#Region "Konstruktor"

    Public Sub New()
        MyBase.New()

        ' Assigned after MyBase.New, so it overrides whatever the base constructor left in this
        ' flag.
        Trimble_TPSDK_Treiber = True
    End Sub

#End Region

#Region "Methoden TPSDK-Tachymeter"

    ''' <summary>
    ''' Anfahren eines Punktes =>
    ''' Setzen des Tachymeters auf die gewünschte Richtung / Zenitwinkel
    ''' </summary>
    ''' <param name="dZenit">Gewünschter Zenitwinkel (in gon)</param>
    ''' <param name="dRichtung">Gewünschte Richtung (in gon)</param>
    ''' <param name="dStrecke">Gewünschte Strecke (in m)</param>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, _
                                  ByVal dRichtung As Double, _
                                  ByVal dStrecke As Double)

        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub

        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        ' Only the setting Hz_V_anfahren turns both axes. Every other value of
        ' Sollwertabsteckung_Interpretiert turns the horizontal axis only, although dStrecke is
        ' passed in both cases.
        If Parameter.Sollwertabsteckung_Interpretiert = Parameter.eSollwertabsteckung.Hz_V_anfahren Then
            Call Trimble_TPSDK.Anfahren(dZenit, dRichtung, dStrecke, Tachymeter_Trimble_TPSDK.Anfahren_mögliche_Arten.Hz_V_anfahren)
        Else
            Call Trimble_TPSDK.Anfahren(dZenit, dRichtung, dStrecke, Tachymeter_Trimble_TPSDK.Anfahren_mögliche_Arten.Hz_anfahren)
        End If
    End Sub

    ''' <summary>
    ''' Messung
    ''' </summary>
    ''' <param name="Messmodus">Nur eingeschränkt möglich, je nach Tachyausbaustufe</param>
    ''' <param name="dStrecke">Strecke in m</param>
    ''' <param name="dRichtung">Richtung in gon</param>
    ''' <param name="dZenit">Zenitwinkel in gon</param>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, _
                                     ByRef dRichtung As Double, _
                                     ByRef dStrecke As Double, _
                                     ByRef dZenit As Double) As Boolean

        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Dim Modus As Tachymeter_Trimble_TPSDK.Messmodus
        ' Winkel_W maps to angle-only measurement and RL_Standard_R to reflectorless measurement.
        ' Every other program mode falls back to Infrarot.
        Select Case Messmodus
            Case Parameter.Messmodus.Winkel_W
                Modus = Tachymeter_Trimble_TPSDK.Messmodus.Winkel
            Case Parameter.Messmodus.RL_Standard_R
                Modus = Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos
            Case Else
                Modus = Tachymeter_Trimble_TPSDK.Messmodus.Infrarot
        End Select

        ' The SDK call fills the ByRef outputs, and its Boolean is returned unchanged.
        Return Trimble_TPSDK.Messen(Modus, dRichtung, dStrecke, dZenit)
    End Function

    ''' <summary>
    ''' Handelt es sich um eine Trackingmodus-Messung ?
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function I_Messung_im_Trackingmodus() As Boolean
        ' True only when the model supports tracking and the accuracy mode is Tracking (2).
        ' Whether tracking is actually running (_Trackingmodus_aktiv) is not checked.
        If Not unterstützt_Trackingmodus Then Return False
        If Messmodus_Genauigkeit <> Messmodus_Genauigkeit_mögliche_Werte.Tracking Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Tracklight ein- bzw. ausschalten
    ''' </summary>
    ''' <param name="Einschalten">Einschalten (True) bzw. Ausschalten (False)</param>
    ''' <returns>Status (+1 = eingeschaltet, 0 = ausgeschaltet
    ''' -1, wenn kein Tracklight vorhanden ist)</returns>
    Public Overrides Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer
        ' -1 when the interface cannot be opened, the same code documented for a missing
        ' tracklight.
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        Return Trimble_TPSDK.Tracklight_An_Aus(Einschalten)
    End Function

    ''' <summary>
    ''' Trackinglight eingeschaltet ?
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Tracklight_Status() As Boolean
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Return Trimble_TPSDK.Tracklight_Status
    End Function

    ''' <summary>
    ''' Joystickmodus ein- bzw. ausschalten
    ''' </summary>
    ''' <param name="Einschalten">Einschalten (True) bzw. Ausschalten (False)</param>
    ''' <returns>Status (+1 = eingeschaltet, 0 = ausgeschaltet
    ''' -1, wenn kein Joystick vorhanden ist)</returns>
    Public Overrides Function Joystick_An_Aus(ByVal Einschalten As Boolean) As Integer
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        Return Trimble_TPSDK.Joystick_An_Aus(Einschalten)
    End Function

    ''' <summary>
    ''' Joystickgeschwindigkeit ändern
    ''' </summary>
    ''' <param name="H"></param>
    ''' <param name="V"></param>
    ''' <returns></returns>
    Public Overrides Function Joystick_Geschwindigkeit_ändern(ByVal H As Double, ByVal V As Double) As Integer
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        Return Trimble_TPSDK.Joystick_Geschwindigkeit_ändern(H, V)
    End Function

    ''' <summary>
    ''' Automatisches Einloggen auf den Reflektor
    ''' </summary>
    Public Overrides Function auf_Prisma_einloggen() As Integer
        ' The search result code is discarded; success is judged only by Lockstatus afterwards.
        ' That call also returns False if the interface cannot be opened, so the result is 0 when
        ' locked and -1 in every other case.
        Call Prismensuche("0")

        If Me.Lockstatus = False Then Return -1

        Return 0
    End Function

    ''' <summary>
    ''' Auf Prisma ausloggen (ATR-Lock ausschalten)
    ''' </summary>
    ''' <param name="Einschalten">True=Einschalten, False=Ausschalten</param>
    ''' <returns></returns>
    Public Overrides Function ATR_Lock_An_Aus(ByVal Einschalten As Boolean) As Integer
        ' Both True and False lead to Prisma_ausloggen. The result is 0 whenever the interface
        ' opened.
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        Call Trimble_TPSDK.Prisma_ausloggen()

        Return 0
    End Function

    ''' <summary>
    ''' Suchmodus mit Parameter
    ''' </summary>
    ''' <param name="Modus">[0] / Horizontal / Vertikal</param>
    ''' <returns></returns>
    Public Overloads Overrides Function Prismensuche(ByVal Modus As String) As Integer
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        Statusmeldung(eStatusmeldung.Prisma_suchen)

        ' The mode string is passed to the SDK as given; auf_Prisma_einloggen uses "0".
        Return Trimble_TPSDK.Prismensuche(Modus)
    End Function
    ''' <summary>
    ''' Reading goes through the inherited Prismensuche_läuft, while writing sets
    ''' Prismensuche_läuft_lokal.
    ''' </summary>
    Public Property Prismensuche_läuft_TPSDK() As Boolean
        Get
            Return Me.Prismensuche_läuft
        End Get
        Set(ByVal value As Boolean)
            Me.Prismensuche_läuft_lokal = value
        End Set
    End Property

    Public Overrides Function Batteriestatus() As Double
        ' -1.0 marks "no value" when the interface cannot be opened.
        If Not SchnittstellenManager_Öffnen(True) Then Return -1.0

        Return Trimble_TPSDK.Batteriestatus
    End Function

    Public Overrides Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer
        If Not SchnittstellenManager_Öffnen(True) Then Return -1

        ' Assigning to the function name sets the return value, the same as Return.
        Laserpointer_An_Aus = Trimble_TPSDK.Laserpointer_An_Aus(Einschalten)
    End Function

    Public Overrides Function Laserpointer_Status() As Boolean
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Return Trimble_TPSDK.Laserpointer_Status
    End Function

    Public Overrides Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        ' The status of the last receive is checked first, so a False there ends the call before
        ' the interface is opened.
        If Not SchnittstellenManager_empfange_Daten_letzter_Status Then Return False
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Return Trimble_TPSDK.Neigungssensor_ermittle_Position(CrossIncline, LengthIncline)
    End Function

    Public Overrides Function Lockstatus() As Boolean
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Return Trimble_TPSDK.Lockstatus
    End Function

    ''' <summary>
    ''' Verbunden mit Tachymeter ?
    ''' </summary>
    ''' <returns></returns>
    Public Function ist_verbunden() As Boolean
        ' This check does not open the interface; a missing SDK object simply counts as not
        ' connected.
        If Trimble_TPSDK Is Nothing Then Return False

        Return (Trimble_TPSDK.Verbindungsstatus = Global.Trimble.Ssi.Connection.ConnectionState.Connected)
    End Function

    Public Function PPM_berechnen(ByVal Temperatur As Double, ByVal Luftdruck As Double) As Double
        ' Temperatur and Luftdruck are passed unchanged; 0.0 is returned when the interface cannot
        ' be opened.
        If Not SchnittstellenManager_Öffnen(True) Then Return 0.0

        Return Trimble_TPSDK.PPM(Temperatur, Luftdruck)
    End Function

    Public Overrides Function Richtung_und_Zenitwinkel_messen(ByRef Richtung As Double, ByRef Zenit As Double) As Boolean
        If Not SchnittstellenManager_empfange_Daten_letzter_Status Then Return False
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        ' Must be reset before the worker starts. Otherwise a True left over from the previous
        ' call would end the wait loop at once and return stale angles.
        _THREAD_abgeschlossen = False

        Try

            Dim thrTrimbleTPSDK_Winkelmessung As Thread

            ' GetIdleAngles runs on a background thread while this thread pumps messages every 30
            ' ms, so the window stays responsive. There is no timeout: the loop ends only when the
            ' worker sets _THREAD_abgeschlossen, which it does even after an exception.
            thrTrimbleTPSDK_Winkelmessung = New Thread(AddressOf Richtung_und_Zenitwinkel_messen_THREAD)
            thrTrimbleTPSDK_Winkelmessung.IsBackground = True
            thrTrimbleTPSDK_Winkelmessung.Start()

            While Not _THREAD_abgeschlossen
                DoEvents()
                Threading.Thread.Sleep(30)
            End While

            ' A reported success with a NaN angle counts as failure.
            If _Erfolg_THREAD Then
                If Double.IsNaN(_Richtung_THREAD) OrElse Double.IsNaN(_Zenit_THREAD) Then Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        ' The ByRef outputs are written only on success; on failure the caller's values stay
        ' unchanged.
        If _Erfolg_THREAD Then
            Richtung = _Richtung_THREAD : Zenit = _Zenit_THREAD
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Worker for Richtung_und_Zenitwinkel_messen. The results are written before
    ''' _THREAD_abgeschlossen is set, and any exception is caught so that the flag is set in every
    ''' case.
    ''' </summary>
    Private Sub Richtung_und_Zenitwinkel_messen_THREAD()
        Try
            _Erfolg_THREAD = Trimble_TPSDK.GetIdleAngles(_Richtung_THREAD, _Zenit_THREAD)
        Catch ex As Exception
            _Erfolg_THREAD = False
        End Try

        _THREAD_abgeschlossen = True
    End Sub

    Public Function SensorName() As String
        ' Empty string when the interface cannot be opened.
        If Not SchnittstellenManager_Öffnen(True) Then Return String.Empty

        Return Trimble_TPSDK.GetSensorName
    End Function

    ''' <summary>
    ''' Aktuellen Messvorgang abbrechen
    ''' </summary>
    Public Overrides Sub Messung_abbrechen()
        ' The interface is not opened here; the cancel is forwarded only if the SDK object exists.
        If Trimble_TPSDK Is Nothing Then Exit Sub

        Call Trimble_TPSDK.Messung_abbrechen()
    End Sub

    ''' <summary>
    ''' Trackingmodus einschalten
    ''' 06.03.14
    ''' </summary>
    Public Overrides Function Trackingmodus_einschalten() As Boolean
        ' Calling it while tracking is active returns True without restarting anything.
        If _Trackingmodus_aktiv Then Return True

        ' A distance of 0.0 serves as the "no value yet" marker for the wait loop below.
        Trackingmodus_S_lokal = 0.0 : Trackingmodus_R_lokal = 0.0 : Trackingmodus_Z_lokal = 0.0

        ' Tracking needs a prism lock. If none exists, a wait dialog is shown during the login
        ' attempt and closed on both the success and the failure path.
        If Lockstatus() = False Then
            Call WarteDialogAnzeigen(Parameter.ParentForm, 1, "Trackingmodus", "Prisma suchen / einloggen...", True, False)

            If auf_Prisma_einloggen() <> 0 Then
                Call WarteDialogSchließen()
                Return False
            End If

            Call WarteDialogSchließen()
        End If

        ' Must be set before the worker starts, because the worker loop runs only while this flag
        ' is True.
        _Trackingmodus_aktiv = True

        Trimble_TPSDK.Trackingmodus_einschalten()

        ' Thread für die Aktualisierung der Trackingmodus-Parameter
        Dim thrTrackingmodus As New Thread(AddressOf Trackingmodus)
        ' A background thread, so a running tracking loop does not keep the process alive.
        thrTrackingmodus.IsBackground = True
        thrTrackingmodus.Start()

        ' Vorsichtshalber ... Abbruch, wenn nach spätestens 5 Sekunden immer noch keine Werte vorhanden sind
        Dim SW As New Stopwatch : SW.Start()

        ' Polls every 50 ms for the first nonzero distance. For example, if the distance is still
        ' 0.0 after 5000 ms, tracking is switched off and False is returned. A real distance of
        ' exactly 0.0 is treated the same as no value.
        While Trackingmodus_S_lokal = 0.0
            DoEvents()
            Threading.Thread.Sleep(50)

            If SW.ElapsedMilliseconds > 5000 Then Exit While
        End While

        SW.Stop()

        If Trackingmodus_S_lokal = 0.0 Then Call Trackingmodus_ausschalten()

        Return Not (Trackingmodus_S_lokal = 0.0)
    End Function

    ''' <summary>
    ''' Im Trackingmodus stoppen
    ''' 06.03.14
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Trackingmodus_ausschalten() As Boolean
        ' Calling it while tracking is already off returns True and does nothing.
        If Not _Trackingmodus_aktiv Then Return True

        ' Cleared first so the worker loop ends at its next check.
        _Trackingmodus_aktiv = False

        Call Trimble_TPSDK.Trackingmodus_ausschalten()

        ' Kurze Pause, damit der Thread aus der Schleife rauskommen kann
        Threading.Thread.Sleep(250)

        ' Cleared after the pause, so a value written in the worker's last round does not remain.
        Trackingmodus_S_lokal = 0.0 : Trackingmodus_R_lokal = 0.0 : Trackingmodus_Z_lokal = 0.0

        Return True
    End Function

    ''' <summary>
    ''' Copies distance, direction and zenith from the SDK every 50 ms while _Trackingmodus_aktiv is
    ''' True. Exceptions break into an attached debugger; without a debugger they are ignored and
    ''' the loop continues.
    ''' </summary>
    Private Sub Trackingmodus()
        While _Trackingmodus_aktiv
            Try
                Trackingmodus_S_lokal = Trimble_TPSDK.Trackingmodus_S
                Trackingmodus_R_lokal = Trimble_TPSDK.Trackingmodus_R
                Trackingmodus_Z_lokal = Trimble_TPSDK.Trackingmodus_Z
            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try

            Threading.Thread.Sleep(50)
        End While
    End Sub

#End Region

#Region "Get / Let Eigenschaften TPSDK-Tachymeter"

    ''' <summary>
    ''' Read-only; the only way to change the value is initialisiere_Messmodus_Genauigkeit.
    ''' </summary>
    Public ReadOnly Property Messmodus_Genauigkeit() As Messmodus_Genauigkeit_mögliche_Werte
        Get
            Return _Messmodus_Genauigkeit
        End Get
    End Property
    Public Sub initialisiere_Messmodus_Genauigkeit(Genauigkeit As Messmodus_Genauigkeit_mögliche_Werte)
        _Messmodus_Genauigkeit = Genauigkeit
    End Sub

    Public ReadOnly Property unterstützt_Messmodus_Genauigkeit() As Boolean
        Get
            Return Me.unterstützt_Messmodus_Genauigkeit_lokal
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Serial driver at 9600 baud, 8 data bits, no parity and one stop bit. The user triggers the
''' measurement on the instrument, and the program then fetches and parses the record.
''' </summary>
Public Class Zeiss_CS : Inherits Tachymeter_Basis
    ' Nur Messungen, kann man für die Satzaufnahme verwenden

#Region "Eigenschaften"
    ''' <summary>
    ''' Applied to each receive in Messen.
    ''' </summary>
    Private _Timeout_ms As Integer = 10000        ' Timeout

    Public Shared Tachymetername As String = "Zeiss C/S-Serie"
#End Region

#Region "Konstruktor"

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.Zeiss_CS_Serie : Tachynummer = 705
        unterstützt_Anfahren_lokal = False : Tachyname = Tachymetername
        Baudrate = 9600
        Parität = System.IO.Ports.Parity.None
        Datenbits = 8
        Stopbits = System.IO.Ports.StopBits.One
    End Sub

#End Region

#Region "overrides"
    Public Overrides Function ist_Threadfähig() As Boolean
        Return False
    End Function

    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
        ' Nicht unterstützt
    End Sub

    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Dim Ausgabe As String = "", Antwort As String
        Dim Erfolg As Boolean = True

        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Ausgabe = String.Empty : Antwort = String.Empty

        ' The first receive waits up to _Timeout_ms for the instrument after the user has been
        ' asked to trigger. Its content in Antwort is not parsed; only the reply to "B" is.
        Hinweis_mit_Timeout_anzeigen("Bitte Messung auslösen!", 0, eHinweisMitTimeout_Icon.Info, False, True)

        Try
            Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms)
            Erfolg = SchnittstellenManager_sende_Daten("B" & vbCrLf, 5000)
            Erfolg = SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
            Erfolg = SchnittstellenManager_sende_Daten("Z" & vbCrLf, 5000)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Messung!")
        End Try

        Hinweis_mit_Timeout_schließen()

        If Erfolg Then
            ' Bit flags: distance adds 1, Hz adds 2, V adds 4, and Mid positions are 1-based. A
            ' record with "D" at 37, "Hz" at 52 and "V" at 68 gives 7; a record without "D" gives
            ' 6 (angles only); anything else is rejected.
            Dim Felder_gefunden As Integer = 0

            If Mid(Ausgabe, 37, 1) = "D" Then
                ' Convert.ToDecimal parses with the invariant culture, so the dot is read as
                ' the decimal separator whatever the current culture. A field that is not a
                ' number throws here, outside the Try, and reaches the caller.
                dStrecke = Convert.ToDouble(Convert.ToDecimal(Mid(Ausgabe, 39, 12), System.Globalization.CultureInfo.InvariantCulture))
                Felder_gefunden += 1
            End If

            If Mid(Ausgabe, 52, 2) = "Hz" Then
                dRichtung = Convert.ToDouble(Convert.ToDecimal(Mid(Ausgabe, 54, 13), System.Globalization.CultureInfo.InvariantCulture))
                Felder_gefunden += 2
            End If

            If Mid(Ausgabe, 68, 1) = "V" Then
                dZenit = Convert.ToDouble(Convert.ToDecimal(Mid(Ausgabe, 70, 9), System.Globalization.CultureInfo.InvariantCulture))
                Felder_gefunden += 4
            End If

            If Felder_gefunden = 6 OrElse Felder_gefunden = 7 Then
                Return True
            Else
                ' The raw record is shown to the user, and the method then falls through to Return
                ' False.
                Messagebox_mit_Standardbuttons_anzeigen("Datensatz fehlerhaft!" & Environment.NewLine & Environment.NewLine & Ausgabe, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            End If
        End If

        Return False
    End Function
#End Region

End Class

''' <summary>
''' Serial driver at 1200 baud, 7 data bits, odd parity and two stop bits, with a 25 s receive
''' timeout. Anfahren is not supported and does nothing.
''' </summary>
Public Class Zeiss_ELTA : Inherits Tachymeter_Basis

    Public Shared Tachymetername As String = "Zeiss ELTA"

    Private _Timeout_ms As Integer = 25000  ' 25 Sekunden

    Public Sub New()
        MyBase.new()

        Tachytyp = eTachymetertypen.Zeiss_ELTA : Tachynummer = 701 : unterstützt_Anfahren_lokal = False : Tachyname = Tachymetername
        Baudrate = 1200
        Parität = System.IO.Ports.Parity.Odd
        Datenbits = 7
        Stopbits = System.IO.Ports.StopBits.Two
    End Sub

    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)

    End Sub

    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

        Dim Ausgabe As String, Ausgabe1 As String, Erfolg As Boolean = True

        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        '//STRECKE MESSEN
        Ausgabe = ""
        '
        If Messmodus > 0 Then
            '//WINKELMESSMODUS EINSCHALTEN
            If Messmodus = Parameter.Messmodus.Winkel_W Then
                Ausgabe1 = "SM0/ M02;"
            Else
                Ausgabe1 = "SM0/ M01;"
            End If

            '//BEFEHL SENDEN
            Erfolg = Me.SchnittstellenManager_sende_Daten(Ausgabe1 + vbCrLf, 5000)

            '//ANTWORT SCHREIBEN
            If Erfolg Then
                Erfolg = Me.SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
            End If

            TastInk(0.4)

            '//MESSUNG
            If Erfolg Then
                Erfolg = Me.SchnittstellenManager_sende_Daten("S14" & vbCrLf, 5000)
            End If

            If Erfolg Then
                Erfolg = Me.SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
            End If

            TastInk(0.3)
        End If

        '//STRECKE MESSEN
        If Erfolg Then
            Erfolg = Me.SchnittstellenManager_sende_Daten("S14" & vbCrLf, 5000)
        End If

        TastInk(0.15)

        If Erfolg Then
            Erfolg = Me.SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
        End If

        TastInk(0.15)

        If Erfolg Then
            Erfolg = Me.SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
        End If

        TastInk(0.15)


        If Erfolg Then
            '//WERTE ABRUFEN
            Erfolg = Me.SchnittstellenManager_sende_Daten("B" & vbCrLf, 5000)
        End If

        TastInk(0.15)

        If Erfolg Then
            Erfolg = Me.SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)
        End If

        TastInk(0.15)

        If Erfolg Then
            '//ZURÜCKSETZEN DER TACHYMETERANZEIGE
            Erfolg = Me.SchnittstellenManager_sende_Daten("Q" & vbCrLf, 5000)
        End If

        TastInk(0.3)

        If Erfolg Then
            Dim Fehler As Integer

            'FEHLERKONTROLLE
            If Mid(Ausgabe, 5, 3) = "Hz1" Then
                Fehler = 3 'FEHLERFALL 3 - NUR WINKELMESSUNG
            Else
                Fehler = 0 'ALLES OKAY
            End If

            'SPEICHERN DER WERTE
            If Fehler = 0 Then
                ' Val reads only the leading numeric part and yields 0 when there is none.
                dStrecke = Val(Mid(Ausgabe, 17, 10))
                dRichtung = Val(Mid(Ausgabe, 28, 10))
                dZenit = Val(Mid(Ausgabe, 39, 10))
            Else
                dStrecke = 0 : dRichtung = Val(Mid(Ausgabe, 13, 10)) : dZenit = Val(Mid(Ausgabe, 24, 10))
            End If

            ' True once all communication succeeded, even if the parsed values are zero.
            Return True
        End If

        Return False
    End Function
End Class

''' <summary>
''' Serial driver at 9600 baud that supports Anfahren; parity, data bits and stop bits keep their
''' defaults.
''' </summary>
Public Class Zeiss_RecELTA : Inherits Tachymeter_Basis

    Public Shared Tachymetername As String = "Zeiss RecELTA 14/15"
    Private _Timeout_ms As Integer = 25000  ' 25 Sekunden

    Public Sub New()
        MyBase.New()
        Tachytyp = eTachymetertypen.Zeiss_RecELTA : Tachynummer = 702 : unterstützt_Anfahren_lokal = True : Tachyname = Tachymetername
        Baudrate = 9600
        ' Parität, Datenbits und Stopbits werden per default im Windows-Handheld gesetzt
    End Sub

    ' Setzen des Tachymeters auf die gewünschte Richtung
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub

        Dim Ausgabe As String = "", Erfolg As Boolean = True

        ' Statusmeldung ausgeben
        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        '//Drehen zum Punkt
        Erfolg = SchnittstellenManager_sende_Daten("!Khz   |                      " & LTrim(Str(fnr(dRichtung))) + " gon " + vbCrLf, 5000)

        If Not Erfolg Then
            Exit Sub    'ENDE
        End If

        Erfolg = SchnittstellenManager_empfange_Daten(Ausgabe, 10, _Timeout_ms)

        If Not Erfolg Then
            Exit Sub    'ENDE
        End If

        '//FAC EINSCHALTEN
        Erfolg = SchnittstellenManager_sende_Daten("FAC" & vbCrLf, 5000)
    End Sub

    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Dim Antwort As String, Ausgabe1 As String = "", Fehler As Integer, Ergebnis As Integer, StreckenOFF As Integer

        '//STRECKE MESSEN
        Antwort = ""
        ' Winkel_W sends "FW1" and reads no distance (offset 0). Every other mode sends "FMS" and
        ' reads the distance from position 39.
        If Messmodus = Parameter.Messmodus.Winkel_W Then
            Ausgabe1 = "FW1"
            StreckenOFF = 0
        Else
            Ausgabe1 = "FMS"
            StreckenOFF = 39
        End If

        '//BEFEHL SENDEN
        Fehler = If(SchnittstellenManager_sende_Daten(Ausgabe1 + vbCrLf, 5000), 0, 1)

        ' Reads replies until one starts with "A" or failures reach exactly 27. For example, after
        ' a failed send (Fehler = 1), 26 failed receives stop the loop. Replies that arrive
        ' without "A" do not count toward the limit.
        Do
            Fehler += If(SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms), 0, 1)
        Loop Until Left(Antwort, 1) = "A" Or Fehler = 27

        '//WERTE ABRUFEN
        Fehler += If(SchnittstellenManager_sende_Daten("B" + vbCrLf, 5000), 0, 1)

        Fehler += If(SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms), 0, 1)

        '//ZURÜCKSETZEN DER TACHYMETERANZEIGE
        Fehler += If(SchnittstellenManager_sende_Daten("Z" + vbCrLf, 5000), 0, 1)

        '//FEHLERDATEI
        If Fehler = 0 Then
            If StreckenOFF > 0 Then
                dStrecke = Val(Mid(Antwort, StreckenOFF, 12))
            Else
                dStrecke = 0
            End If

            ' Direction is taken from positions 54 to 66 and zenith from 70 to 78; Val gives 0 for
            ' fields without digits.
            dRichtung = Val(Mid(Antwort, 54, 13))
            dZenit = Val(Mid(Antwort, 70, 9))

            ' If all three values are 0, the measurement counts as failed, even though the
            ' communication succeeded.
            If dStrecke = 0 AndAlso dRichtung = 0 AndAlso dZenit = 0 Then
                Ergebnis = 0
            Else
                Ergebnis = 1
            End If
        Else
            Ergebnis = 0
        End If

        Return (Ergebnis <> 0)
    End Function

End Class

#End Region
