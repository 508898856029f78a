
''' <summary>
''' Holds GPS settings as process-wide state; all of its fields and properties are Shared, so no
''' instance is needed. Device-specific values are kept as strings in a dictionary keyed by an enum,
''' and some enum members are aliases that share a key with another member. The first read of any
''' value fills in defaults for every key, but keeps values that were already set. The nested
''' Verbindung class holds the connection type and the Bluetooth device address and name, and also
''' gives the connection type as text.
''' </summary>
Public Class ParameterGPS

    Public Enum eSpezielle_Einstellung
        GPS_Elevationswinkel
        GPS_RefNetworkType
        Alrinor_StaticMode
        SOKKIA_GRIL_Referenzantenne
        TPSDK_ControllerInternet
        TRIMBLE_Funk_COM_Port
        internes_GPS_COM_Port
        ''' <summary>
        ''' Alias with the same value as GPS_RefNetworkType (1), so both names read and write the
        ''' same dictionary entry.
        ''' </summary>
        RefNetworkType = GPS_RefNetworkType
        ''' <summary>
        ''' Alias of TRIMBLE_Funk_COM_Port (value 5); setting either name changes the value read
        ''' under the other.
        ''' </summary>
        TPSDK_Funk_COM_Port = TRIMBLE_Funk_COM_Port
    End Enum

    ''' <summary>
    ''' Values are kept as text and callers convert them, for example the elevation default "10".
    ''' </summary>
    Private Shared _dictSpezielleEinstellungen As New Dictionary(Of eSpezielle_Einstellung, String)
    ''' <summary>
    ''' Becomes True on the first read of any setting; writes leave it unchanged.
    ''' </summary>
    Private Shared _Spezielle_Einstellungen_Defaultwerte_initialisiert As Boolean = False

    Public Shared ParentForm As Form = Nothing


    Public Shared Property Spezielle_Einstellung(ByVal Einstellung As eSpezielle_Einstellung) As String
        Get
            ' Example: setting GPS_Elevationswinkel to "15" before any read stores "15". The first
            ' read then fills in defaults, skips that key and returns "15", while
            ' internes_GPS_COM_Port reads "5".
            If Not _Spezielle_Einstellungen_Defaultwerte_initialisiert Then
                'beim ersten Zugriff auf irgendeinen spez. Einstellungswert initialisiere wir automatisch alle Defaultwerte
                Initialisiere_Defaultwerte_für_spezielle_Einstellungen()
                _Spezielle_Einstellungen_Defaultwerte_initialisiert = True
            End If

            If _dictSpezielleEinstellungen.ContainsKey(Einstellung) Then
                Return _dictSpezielleEinstellungen.Item(Einstellung)
            Else
                ' Reached only for enum values outside the declared members, since initialization
                ' fills all seven distinct keys.
                Return Nothing
            End If
        End Get

        Set(ByVal value As String)
            ' Writes without triggering initialization; the later first read keeps this value.
            _dictSpezielleEinstellungen(Einstellung) = value
        End Set

    End Property

    Private Shared Sub Spezielle_Einstellungen_initialisiere_Defaultwert(ByVal Einstellung As eSpezielle_Einstellung, ByVal Defaultwert As String)
        ' Existing keys are left alone, which is what keeps values set before the first read.
        If _dictSpezielleEinstellungen.ContainsKey(Einstellung) Then
            Exit Sub
        End If

        _dictSpezielleEinstellungen(Einstellung) = Defaultwert

    End Sub


    ''' <summary>
    ''' One call per distinct key; the two aliases need no entry of their own because they share
    ''' these keys.
    ''' </summary>
    Private Shared Sub Initialisiere_Defaultwerte_für_spezielle_Einstellungen()
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.GPS_Elevationswinkel, "10")
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.GPS_RefNetworkType, "1")
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.Alrinor_StaticMode, "0")
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.SOKKIA_GRIL_Referenzantenne, String.Empty)
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.TPSDK_ControllerInternet, "0")
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.TRIMBLE_Funk_COM_Port, "0")
        Spezielle_Einstellungen_initialisiere_Defaultwert(eSpezielle_Einstellung.internes_GPS_COM_Port, "5")
    End Sub


    Public Class Verbindung
        Public Enum eVerbindungsart
            seriell
            Bluetooth
            ''' <summary>
            ''' Alias of seriell, so Verbindungsart_als_Text reports it as "seriell".
            ''' </summary>
            Com = seriell
        End Enum


        ''' <summary>
        ''' Defaults to serial until set; shared by the whole application.
        ''' </summary>
        Private Shared _Verbindungsart As eVerbindungsart = eVerbindungsart.seriell

        ''' <summary>
        ''' The Bluetooth address and name are stored as given and are not tied to the connection
        ''' type; they keep their values when Verbindungsart is switched back to seriell.
        ''' </summary>
        Private Shared _Bluetooth_DeviceAddress As String = ""
        Private Shared _Bluetooth_DeviceName As String = ""

        ''' <summary>
        ''' Bitte beachten: Bei GPS wird als "Geräteanschluß" einzig das "Verbindungsart" unterschieden.
        ''' Andere Angaben (z.B. COM1, COM2,...) stehen in den Einstellungen der speziellen Tachmyseinstellung zu Verfügung 
        ''' </summary>
        Public Shared Property Verbindungsart As eVerbindungsart
            Get
                Return _Verbindungsart
            End Get
            Set(ByVal value As eVerbindungsart)
                _Verbindungsart = value
            End Set
        End Property

        Public Shared ReadOnly Property Verbindungsart_als_Text() As String
            Get
                ' Any value other than Bluetooth, including Com and undeclared values, yields
                ' "seriell".
                Select Case Verbindungsart
                    Case eVerbindungsart.Bluetooth
                        Return "Bluetooth"
                    Case Else
                        Return "seriell"
                End Select

            End Get
        End Property

        Public Shared Property Bluetooth_DeviceAddress As String
            Get
                Return _Bluetooth_DeviceAddress
            End Get
            Set(ByVal value As String)
                _Bluetooth_DeviceAddress = value
            End Set
        End Property

        Public Shared Property Bluetooth_DeviceName As String
            Get
                Return _Bluetooth_DeviceName
            End Get
            Set(ByVal value As String)
                _Bluetooth_DeviceName = value
            End Set
        End Property


        Public Shared ReadOnly Property Funk_Kanal As String
            Get
                Return String.Empty
            End Get
        End Property


        Public Shared ReadOnly Property Funk_NetzwerkID As String
            Get
                Return String.Empty
            End Get
        End Property
    End Class
End Class
