' Defines the abstract base for GNSS antenna drivers, along with a log of connection steps. The
' shared methods build a display list of antenna names from the type enum, map a chosen name back
' to a list index, and then create the matching driver subclass. Because of this, the enum order,
' the label table and the factory's Case numbers must stay in step. Subclasses implement the
' connect, disconnect, correction and NMEA members and override the capability properties, most of
' which report "not supported" in the base. Bluetooth helpers wrap one interface object per
' antenna. clsLog_Verbindung keeps timestamped connection steps and forwards each one to the
' program-wide test log.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Threading
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net
Imports NorbeTia.Basis
Imports OpenNETCF
Imports NorbeTia.Schnittstellen

Public MustInherit Class GPS_Antenne_Basis
    Public Enum mögliche_Verbindungsarten
        serielle_Schnittstelle
        Bluetooth
        ''' <summary>
        ''' Com is an alias with the same value as serielle_Schnittstelle, so the two compare equal
        ''' and cannot be told apart at run time.
        ''' </summary>
        Com = serielle_Schnittstelle
    End Enum
    Public Verbindungsart As mögliche_Verbindungsarten
    <CLSCompliant(False)> _
    Protected _COMPort As String
    ''' <summary>
    ''' Falls back to "COM1" whenever no port was set or it was set to an empty string. The field
    ''' itself stays empty, so subclasses that read _COMPort directly do not see the fallback.
    ''' </summary>
    Public Property COMPort() As String
        Get
            If Not String.IsNullOrEmpty(_COMPort) Then
                Return _COMPort
            End If
            Return "COM1"
        End Get
        Set(ByVal value As String)
            _COMPort = value
        End Set
    End Property
    ''' <summary>
    ''' Members are numbered from 0 in declaration order up to Novatel_GPS_700, and the last four
    ''' reuse earlier values. GNSS_Antennentypen walks these integers in order, so a labelled
    ''' member's position here decides its index in the display list. That index is the Case number
    ''' in GNSS_Antenne_zu_Antennentyp. Inserting a labelled member before TRIMBLE_MOCK shifts every
    ''' later index, and the factory's Case numbers would then point at the wrong drivers.
    ''' </summary>
    Public Enum mögliche_Antennentypen
        nicht_definiert
        Antennendummy
        INTERNES_GPS_MODUL
        EXTERNES_TOOL
        ALTUS_APS_NR2
        ALTUS_APS_NR3
        ALTUS_APS3_V2
        EMLID_REACH_RS2
        GEOMAX_ZENITH20
        GEOMAX_ZENITH25
        GEOMAX_ZENITH35
        ALRINOR_GG02_03
        ALRINOR_GS14
        ALRINOR_GS15
        ALRINOR_GS16
        ALRINOR_GS18
        ALRINOR_GS18_mit_Schrägmessung
        SOUTH_GALAXY_G1
        SOUTH_GALAXY_G1_V2
        SOUTH_GALAXY_G1_Plus
        SOUTH_S82V
        STONEX_S9
        STONEX_S9i
        STONEX_S9_III
        STONEX_S10
        STONEX_S10_mit_Schrägmessung
        TRIMBLE_R6_R8
        TRIMBLE_R10
        TRIMBLE_MOCK
        Selvatro_HiPer_II
        Selvatro_Hyper_V_TPSDialog
        SOKKIA_GRIL
        Novatel_GPS_700
        Simulation = Antennendummy
        Alrinor_SmartAntenna = ALRINOR_GG02_03
        Trimble_GPS_5700_5800_R8 = TRIMBLE_R6_R8
        Trimble5700 = TRIMBLE_R6_R8
    End Enum
    Public MustOverride ReadOnly Property Antennentyp As mögliche_Antennentypen
    ''' <summary>
    ''' Returns the label shown in the selection list. nicht_definiert, the Selvatro, SOKKIA and
    ''' Novatel members, and any integer without a member all fall through to the empty string.
    ''' GNSS_Antennentypen treats that empty string as "not offered". Aliases resolve to their
    ''' target's label, so Trimble5700 gives "TRIMBLE R6 / R8" and Simulation gives "Antennendummy
    ''' (Datei)".
    ''' </summary>
    Public Shared Function Bezeichnung_zu_Antennentyp(ByVal Antennentyp As mögliche_Antennentypen) As String
        Select Case Antennentyp
            Case mögliche_Antennentypen.Antennendummy
                Return "Antennendummy (Datei)"
            Case mögliche_Antennentypen.ALTUS_APS_NR2
                Return "ALTUS APS-NR2"
            Case mögliche_Antennentypen.ALTUS_APS_NR3
                Return "ALTUS APS-NR3"
            Case mögliche_Antennentypen.ALTUS_APS3_V2
                Return "ALTUS APS3 V2"
            Case mögliche_Antennentypen.EMLID_REACH_RS2
                Return "EMLID REACH RS2"
            Case mögliche_Antennentypen.EXTERNES_TOOL
                Return "externe NMEA-Daten"
            Case mögliche_Antennentypen.GEOMAX_ZENITH20
                Return "GEOMAX ZENITH20"
            Case mögliche_Antennentypen.GEOMAX_ZENITH25
                Return "GEOMAX ZENITH25"
            Case mögliche_Antennentypen.GEOMAX_ZENITH35
                Return "GEOMAX ZENITH35"
            Case mögliche_Antennentypen.ALRINOR_GS14
                Return "ALRINOR GS14"
            Case mögliche_Antennentypen.ALRINOR_GS15
                Return "ALRINOR GS15"
            Case mögliche_Antennentypen.ALRINOR_GS16
                Return "ALRINOR GS16"
            Case mögliche_Antennentypen.ALRINOR_GS18
                Return "ALRINOR GS18"
            Case mögliche_Antennentypen.ALRINOR_GS18_mit_Schrägmessung
                Return "ALRINOR GS18 (schräg)"
            Case mögliche_Antennentypen.SOUTH_GALAXY_G1
                Return "SOUTH GALAXY G1"
            Case mögliche_Antennentypen.SOUTH_GALAXY_G1_V2
                Return "SOUTH GALAXY G1 V2"
            Case mögliche_Antennentypen.SOUTH_GALAXY_G1_Plus
                Return "SOUTH GALAXY G1 PLUS"
            Case mögliche_Antennentypen.SOUTH_S82V
                Return "SOUTH S82V"
            Case mögliche_Antennentypen.STONEX_S9
                Return "STONEX S9"
            Case mögliche_Antennentypen.STONEX_S9_III
                Return "STONEX S9 III"
            Case mögliche_Antennentypen.STONEX_S9i
                Return "STONEX S9i"
            Case mögliche_Antennentypen.STONEX_S10
                Return "STONEX S10"
            Case mögliche_Antennentypen.STONEX_S10_mit_Schrägmessung
                Return "STONEX S10 (schräg)"
            Case mögliche_Antennentypen.ALRINOR_GG02_03
                Return "ALRINOR GG02 / GG03"
            Case mögliche_Antennentypen.INTERNES_GPS_MODUL
                Return "internes GPS"
            Case mögliche_Antennentypen.TRIMBLE_R6_R8
                Return "TRIMBLE R6 / R8"
            Case mögliche_Antennentypen.TRIMBLE_R10
                Return "TRIMBLE R10"
            Case mögliche_Antennentypen.TRIMBLE_MOCK
                Return "TRIMBLE TEST"
        End Select
            Return ""
    End Function
    ''' <summary>
    ''' Creates a new driver from a display name as produced by GNSS_Antennentypen, returning a
    ''' fresh instance on each call. For example, "trimble r10" gives index 27 and a
    ''' GPS_Trimble_R10. "keine" and unknown names give index 0 and Nothing. A Nothing name throws
    ''' inside the index lookup before any driver is created.
    ''' </summary>
    Public Shared Function GNSS_Antenne_zu_Antennentyp(ByVal Antennentyp As String, Optional ByRef Verbindungsart_initialisieren As Boolean = False) As GPS_Antenne_Basis
        Dim gewählte_Antenne As GPS_Antenne_Basis = Nothing
        ' The ByRef flag is always overwritten, so any value the caller passes in is ignored. It
        ' ends up False for "keine", an unknown name, the internal module and the Alrinor GG02/03,
        ' and True otherwise.
        Verbindungsart_initialisieren = True
        Dim Index As Integer = GNSS_Index_zu_gewähltem_Antennentyp(Antennentyp)
        ' The Case numbers are list positions, not enum values. They match the enum values only
        ' because "keine" sits at position 0 and nicht_definiert, the only unlabelled member
        ' before TRIMBLE_MOCK, has value 0. The Cases are not in numeric order, so check the
        ' numbers themselves when adding one.
        Select Case Index
            Case 0
                gewählte_Antenne = Nothing
                Verbindungsart_initialisieren = False
            Case 1
                gewählte_Antenne = New GPS_Antennendummy
            Case 4
                gewählte_Antenne = New GPS_Altus_APS_NR2
            Case 5
                gewählte_Antenne = New GPS_Altus_APS_NR3
            Case 6
                gewählte_Antenne = New GPS_Altus_APS3_V2
            Case 7
                gewählte_Antenne = New GPS_Emlid_Reach_RS2
            Case 3
                gewählte_Antenne = New GPS_externes_Tool
            Case 8
                gewählte_Antenne = New GPS_GeoMax_Zenith20
            Case 9
                gewählte_Antenne = New GPS_GeoMax_Zenith25
            Case 10
                gewählte_Antenne = New GPS_GeoMax_Zenith35
            Case 2
                gewählte_Antenne = New GPS_internes_Modul
                Verbindungsart_initialisieren = False
            Case 11     'ALRINOR GG02/03
                gewählte_Antenne = New GPS_Alrinor_GG02_03
                Verbindungsart_initialisieren = False
            Case 12     'ALRINOR GS14
                gewählte_Antenne = New GPS_Alrinor_GS14
            Case 13     'ALRINOR GS15
                gewählte_Antenne = New GPS_Alrinor_GS15
            Case 14     'ALRINOR GS16
                gewählte_Antenne = New GPS_Alrinor_GS16
            Case 15     'ALRINOR GS18
                gewählte_Antenne = New GPS_Alrinor_GS18
            Case 16     'ALRINOR GS18 (Schräg)
                gewählte_Antenne = New GPS_Alrinor_GS18_mit_Schrägmessung
            Case 17     'SOUTH GALAXY G1
                gewählte_Antenne = New GPS_South_Galaxy_G1
            Case 18     'SOUTH GALAXY G1 V2
                gewählte_Antenne = New GPS_South_Galaxy_G1_V2
            Case 19     'SOUTH GALAXY G1 PLUS
                gewählte_Antenne = New GPS_South_Galaxy_G1_Plus
            Case 20     'South S82V
                gewählte_Antenne = New GPS_South_S82V
            Case 21     'STONEX S9
                gewählte_Antenne = New GPS_Stonex_S9
            Case 23     'STONEX S9 III
                gewählte_Antenne = New GPS_Stonex_S9_III
            Case 22     'STONEX S9i
                gewählte_Antenne = New GPS_Stonex_S9i
            Case 24     'STONEX S10
                gewählte_Antenne = New GPS_Stonex_S10
            Case 25     'STONEX S10 (Schräg)
                gewählte_Antenne = New GPS_Stonex_S10_mit_Schrägmessung
            Case 26     'Trimble R6 R8
                gewählte_Antenne = New GPS_Trimble_R8
            Case 27     'Trimble R10
                gewählte_Antenne = New GPS_Trimble_R10
            Case 28     'Trimble TEST
                gewählte_Antenne = New GPS_Trimble_MOCK
        End Select
        Return gewählte_Antenne
    End Function
    ''' <summary>
    ''' Returns "keine" followed by each non-empty label, in enum value order. The loop counts
    ''' integers from 0 up to the number of values Enum2 reports. Integers without a label,
    ''' including any past the last member, produce an empty string and are left out. The list is
    ''' rebuilt on every call.
    ''' </summary>
    Public Shared Function GNSS_Antennentypen() As List(Of String)
        Dim Antennentypen As New List(Of String)
        Antennentypen.Add("keine")
        Dim Anzahl_mögl_Antennentypen As Integer = Enum2.GetValues(GetType(mögliche_Antennentypen)).Length
        For i As Integer = 0 To Anzahl_mögl_Antennentypen - 1
            ' The loop steps through integers rather than names, so alias names are never visited
            ' separately and each label appears once.
            Dim Anzeige_Antennentyp As String = Bezeichnung_zu_Antennentyp(CType(i, mögliche_Antennentypen))
            If Anzeige_Antennentyp <> "" Then
                Antennentypen.Add(Anzeige_Antennentyp)
            End If
        Next
        Return Antennentypen
    End Function
    ''' <summary>
    ''' Matching ignores case and surrounding spaces on both sides, so " alrinor gs14 " yields 12. Any
    ''' text not in the list, including "keine", yields 0. Antennentyp must not be Nothing, since
    ''' ToLower is called on it.
    ''' </summary>
    Public Shared Function GNSS_Index_zu_gewähltem_Antennentyp(ByVal Antennentyp As String) As Integer
        ' The list is built afresh for every lookup, so the returned index always reflects the
        ' current enum and label table.
        Dim Antennentypen As List(Of String) = GNSS_Antennentypen()
        Antennentyp = Antennentyp.ToLower.Trim
        For i As Integer = 0 To Antennentypen.Count - 1
            If Antennentyp = Antennentypen(i).ToLower.Trim Then
                Return i
            End If
        Next
        Return 0
    End Function
    Public MustOverride Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
    Public MustOverride Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
    Public MustOverride ReadOnly Property Antenne_verbunden As Boolean
    Public MustOverride Sub Echtzeitkorrekturen_verbinden()
    Public MustOverride Sub Echtzeitkorrekturen_trennen()
    Public MustOverride ReadOnly Property Echtzeitkorrekturen_verbunden As Boolean
    Public MustOverride Function Hole_NMEA_Daten() As List(Of String)
    Public MustOverride ReadOnly Property Höhenoffset As Double
    ''' <summary>
    ''' In the base class the interface, NTRIP settings, correction support and mountpoint list
    ''' count as available. The KANN_ flags and most Unterstützt_ flags below default to False.
    ''' Drivers override only what differs.
    ''' </summary>
    Public Overridable ReadOnly Property Schnittstelle_konfigurierbar As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overridable ReadOnly Property NTRIP_Verbindung_konfigurierbar As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overridable ReadOnly Property hat_eigenen_Verbindungseinstellungen_Dialog As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable Function Echtzeitkorrekturen_unterstützt() As Boolean
        Return True
    End Function
    Protected Const Mountpointliste_ermitteln_Text_frmProgress As String = "ermittle Mountpointliste"
    ''' <summary>
    ''' The base version returns a new empty list, never Nothing, even though
    ''' Mountpointliste_unterstützt defaults to True.
    ''' </summary>
    Public Overridable Function Mountpointliste_ermitteln() As List(Of String)
        Return New List(Of String)
    End Function
    Public Overridable ReadOnly Property Mountpointliste_unterstützt As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Only stored here, for subclasses that need an owning form.
    ''' </summary>
    Private _ParentForm As Form
    Public Property ParentForm() As Form
        Get
            Return _ParentForm
        End Get
        Set(ByVal Wert As Form)
            _ParentForm = Wert
        End Set
    End Property
    Public Overridable ReadOnly Property KANN_GSV() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_GSA() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_GGA() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_GGQ() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_RMC() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_LLQ() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_GST() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Signal strength defaults to -1 and the two text properties below default to Nothing. The
    ''' battery levels further down default to 0 instead.
    ''' </summary>
    Public Overridable ReadOnly Property Signalstärke() As Single
        Get
            Return -1
        End Get
    End Property
    Public Overridable ReadOnly Property Netzbetreiber() As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property Verbindungsart_2G_3G_4G() As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' These driver hooks do nothing in the base. Treiber_initialisiert stays False even after
    ''' Treiber_Initialisieren has been called, unless a subclass overrides both.
    ''' </summary>
    Public Overridable Sub Treiber_Initialisieren()
    End Sub
    Public Overridable Sub Treiber_Deinitialisieren()
    End Sub
    Public Overridable ReadOnly Property Treiber_initialisiert() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Empty by default, matching hat_eigenen_Verbindungseinstellungen_Dialog being False.
    ''' </summary>
    Public Overridable Sub Verbindungseinstellungen_anzeigen(ByVal ParentWindowHandle As IntPtr)
    End Sub
    Public Overridable ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable Sub Verbindungstest()
    End Sub
    ''' <summary>
    ''' By default there are two battery slots labelled "L" and "R", with level 0, inactive, and a
    ''' remaining time of -1. Akkuabfrage does nothing in the base, so these values change only in
    ''' drivers that override the query as well as the getters.
    ''' </summary>
    Public Overridable ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuStatus() As Single
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuStatus1() As Single
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuStatus2() As Single
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuAktiv1() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuAktiv2() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Akkuabfrage_2_Akkus_vorhanden() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Akkuabfrage_Restdauer() As Single
        Get
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Returns the current time on every read, not the time of any stored query.
    ''' </summary>
    Public Overridable ReadOnly Property Akkuabfrage_Prüfuhrzeit() As DateTime
        Get
            Return Now
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuBeschriftung1() As String
        Get
            Return "L"
        End Get
    End Property
    Public Overridable ReadOnly Property AkkuBeschriftung2() As String
        Get
            Return "R"
        End Get
    End Property
    Public Overridable Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
    End Sub
    Public Overridable ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property TRIMBLE_TPSDK_Treiber() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Unterstützt_Libelle() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Libelle_Winkel_X() As Double
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property Libelle_Winkel_Y() As Double
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property Unterstützt_Richtungswinkel() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Richtungswinkel() As Double
        Get
            Return 0
        End Get
    End Property
    Public Overridable ReadOnly Property Unterstützt_StatischenModus() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property Unterstützt_Absteckung_in_Antennenrichtung() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' NorbeTia-driven basic configuration is off by default, with an empty prompt text, and
    ''' Antenne_konfigurieren below is an empty hook.
    ''' </summary>
    Public Overridable ReadOnly property Unterstützt_Grundkonfiguration_durch_NorbeTia As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly property Grundkonfiguration_durch_NorbeTia_Abfragetext As String
        Get
            Return string.empty
        End Get
    End Property


    Public Overridable Sub Antenne_konfigurieren()
    End Sub
    ''' <summary>
    ''' Reports False in the base. Callers that omit the antenna height pass Double.MinValue, so
    ''' overrides must treat that value as "no height given".
    ''' </summary>
    Public Overridable Function StatischerModus(ByVal an_aus As Boolean, Optional ByVal Antennenhöhe As Double = Double.MinValue) As Boolean
        Return False
    End Function
    Public Overridable ReadOnly Property Verwendet_Schrägmessung() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable Sub Schrägmessung_initialisiere_Antennenhöhe(ByVal Antennenhöhe As Double)
    End Sub
    Public Overridable ReadOnly Property Antenne_korrigiert_aktuell_Schrägstellung() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Defaults to NaN rather than 0. Every comparison with NaN is false, so callers must test it
    ''' with Double.IsNaN.
    ''' </summary>
    Public Overridable ReadOnly Property Schrägstellung_Winkel() As Double
        Get
            Return Double.NaN
        End Get
    End Property
    Public Overridable ReadOnly Property Buttonbezeichnung_Antenne_verbinden As String
        Get
            Return "Antenne verbinden"
        End Get
    End Property
    Public Overridable ReadOnly Property Buttonbezeichnung_Antenne_trennen As String
        Get
            Return "Antenne trennen"
        End Get
    End Property
    ''' <summary>
    ''' Extracts mountpoint names from an NTRIP sourcetable. Each line starting with "STR;", in any
    ''' letter case, contributes its second semicolon-separated field. The first occurrence wins and
    ''' the original order is kept. For example, "STR;MP1;..." followed later by "str;MP1;..."
    ''' yields the single entry "MP1". CAS and NET lines are ignored, and lines are split on
    ''' Environment.NewLine only.
    ''' </summary>
    Public Shared Function NTRIP_Sourcetable_ermittle_Mountpoints(ByVal Sourcetable As String) As List(Of String)
        Dim Mountpunkte As New List(Of String)
        Dim Sourcetabellenzeilen() As String = Split(Sourcetable, Environment.NewLine)
        For i As Integer = 0 To Sourcetabellenzeilen.Length - 1
            If Sourcetabellenzeilen(i).ToLower.StartsWith("str;") = True Then
                Dim Mountpointzeile() As String = Sourcetabellenzeilen(i).Split(";"c)
                ' A bare "STR;" line still splits into two fields and adds an empty name. The
                ' duplicate check below is case-sensitive, so "MP1" and "mp1" are both kept.
                If Mountpointzeile.Length > 1 Then
                    If Mountpunkte.Contains(Mountpointzeile(1)) = False Then
                        Mountpunkte.Add(Mountpointzeile(1))
                    End If
                End If
            End If
        Next
        Return Mountpunkte
    End Function
    ''' <summary>
    ''' One Bluetooth interface per antenna instance, created with the object and shared by all the
    ''' helpers below. The field is never reassigned, so the property always returns this same
    ''' object.
    ''' </summary>
    Private _Schnittstelle_Bluetooth As New Schnittstelle_Bluetooth
    Public ReadOnly Property Schnittstelle_Bluetooth() As Schnittstelle_Bluetooth
        Get
            Return _Schnittstelle_Bluetooth
        End Get
    End Property
    Public Sub New()

    End Sub
    Protected Shared Function Bluetooth_Geräte_Auswahldialog() As DialogResult
        Return Funktionen.Bluetooth_Geräte_Auswahldialog()
    End Function
    Protected Function Bluetooth_Verbindung_Öffnen(Optional ByVal PIN As String = "") As Boolean
        ' The device address and name come from the global ParameterGPS settings, not from this
        ' instance. The stored address is cast to Long for BluetoothAddress, and 10000 is passed
        ' as the timeout for opening.
        Dim BTAddress As New BluetoothAddress(CType(ParameterGPS.Verbindung.Bluetooth_DeviceAddress, Long))
        Return _Schnittstelle_Bluetooth.Öffnen(BTAddress, ParameterGPS.Verbindung.Bluetooth_DeviceName, PIN, 10000)
    End Function
    Protected Sub Bluetooth_Verbindung_Schließen()
        _Schnittstelle_Bluetooth.Schließen()
    End Sub
    ''' <summary>
    ''' Endzeichen and Timeout default to -1 and are passed through unchanged, so their meaning is
    ''' set by Schnittstelle_Bluetooth.
    ''' </summary>
    Protected Function Bluetooth_empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Schnittstelle_Bluetooth.Empfange_Daten(Daten, Endzeichen, Timeout)
    End Function
    Protected Function Bluetooth_sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout)
    End Function
    ''' <summary>
    ''' The byte overload asks for a buffer flush by default, while the string overload passes no
    ''' flush flag at all.
    ''' </summary>
    Protected Function Bluetooth_sende_Daten(ByVal Daten As Byte(), Optional ByVal Timeout As Integer = -1, Optional ByVal Flushbuffer_durchführen As Boolean = True) As Boolean
        Return _Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout, Flushbuffer_durchführen)
    End Function
    Protected Sub Bluetooth_Flushbuffer()
        _Schnittstelle_Bluetooth.FlushBuffer()
    End Sub
    Protected Function Bluetooth_ist_verbunden() As Boolean
        Return _Schnittstelle_Bluetooth.ist_verbunden()
    End Function

    ''' <summary>
    ''' Created per antenna. MostRecentGGA below has no getter and only writes into this controller.
    ''' </summary>
    Protected ControllerNTRIP As New clsControllerNTRIP
    Public Overridable ReadOnly Property Unterstützt_ControllerNTRIP As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property ControllerNTRIPErforderlich As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' True only when the driver supports a controller-side NTRIP link and the settings switch it
    ''' on. Because of OrElse, the setting is read only when support is True.
    ''' </summary>
    Public Overridable ReadOnly Property ControllerNTRIPVerwenden As Boolean
        Get
            If Not Unterstützt_ControllerNTRIP OrElse Not Einstellungen_ReadOnly.ControllerNTRIP Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Protected so drivers can assign their settings. Outside code reads them through
    ''' Einstellungen_ReadOnly, which cannot replace the field.
    ''' </summary>
    Protected Einstellungen As New GPS_Antenne_Einstellungen
    Public ReadOnly Property Einstellungen_ReadOnly() As GPS_Antenne_Einstellungen
        Get
            Return Einstellungen
        End Get
    End Property

    Public WriteOnly Property MostRecentGGA As String
        Set(ByVal value As String)
            ControllerNTRIP.MostRecentGGA = value
        End Set
    End Property
    Public Log_Verbindung As New clsLog_Verbindung
End Class

#Region "Class clsLog_Verbindung"
''' <summary>
''' Keeps a list of timestamped messages for each antenna and passes every message on to
''' Funktionen.Log_Verbindungstest_GPS, together with its error flag.
''' </summary>
Public Class clsLog_Verbindung
    Public Logeinträge As New List(Of String)
    Public Sub Log(ByVal Text As String, Optional ByVal als_Fehler_markieren As Boolean = False)
        ' Blank text is still forwarded to the program log below. Text must not be Nothing, since
        ' Trim is called on it.
        If Text.Trim <> "" Then     'nur nicht-leere Texte in die lokale Variable übernehmen.
            Logeinträge.Add(Now.ToString("dd.MM.yyyy HH:mm:ss") & ": " & Text)
        End If
        Funktionen.Log_Verbindungstest_GPS(Text, als_Fehler_markieren)
    End Sub
    Public Sub Sende_Befehl(ByVal Befehl As String)
        Log("SENDE '" & Befehl & "'")
    End Sub
    Public Sub Empfange_Rückgabe(ByVal Rückgabe_Antenne As String)
        ' A blank reply is logged as a missing response rather than as empty quotes.
        ' Rückgabe_Antenne must not be Nothing.
        If Rückgabe_Antenne.Trim <> "" Then
            Log("EMPFANGE '" & Rückgabe_Antenne & "'")
        Else
            Log("=> keine Rückmeldung von der Antenne erhalten")
        End If
    End Sub

    Public Sub Konfigurieren_Start()
        Log("Antenne wird konfiguriert")
    End Sub
    Public Sub Konfigurieren_Ende()
        Log("Konfiguration abgeschlossen")
    End Sub

    Public Sub Mountpointliste_Start()
        Log("Mountpointliste wird abgefragt")
    End Sub
    Public Sub Mountpointliste_Ende()
        Log("Mountpointliste abgeschlossen")
    End Sub


    Public Sub Verbindung_Start()
        ' GetVersionsnummer fills the string through its argument. The connection type text is
        ' read from the global ParameterGPS.
        Dim Versionsnummer As String = String.Empty
        Funktionen.GetVersionsnummer(Versionsnummer)
        Log("Antennenverbindung wird hergestellt [" & ParameterGPS.Verbindung.Verbindungsart_als_Text & "] [Version " & Versionsnummer & "]")
    End Sub
    Public Sub Verbindung_Ende()
        Log("Antennen-Verbindungsaufbau abgeschlossen")
    End Sub
    Public Sub Verbindung_trennen_Start()
        Log("Antennenverbindung wird getrennt [" & ParameterGPS.Verbindung.Verbindungsart_als_Text & "]")
    End Sub
    Public Sub Verbindung_trennen_Ende()
        Log("Antennenverbindung getrennt")
    End Sub
    ''' <summary>
    ''' Replaces any set secret with six asterisks, whatever its length, and turns Nothing or empty
    ''' into "". The log therefore shows only whether a password or PIN was configured.
    ''' </summary>
    Private Shared Function Geheimnis_maskieren(ByVal Wert As String) As String
        If String.IsNullOrEmpty(Wert) Then
            Return ""
        End If
        Return "******"
    End Function
    Public Sub Verbindung_Internet_Start()
        Try
            ' Reads the settings of the global antenna, not of whichever antenna owns this log.
            ' Internet messages are skipped for the telephone profile. The outer Try swallows any
            ' failure, such as the global antenna being Nothing, so logging cannot interrupt a
            ' connection.
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Dim Text As String = "Internetverbindung wird hergestellt"
                ' If reading a setting throws, this inner Try keeps the plain heading, so the
                ' message is still logged without the details.
                Try
                    Text = Text & Environment.NewLine & "[Benutzer: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.APN_Benutzername & "'" & ", " & "Kennwort: '" & Geheimnis_maskieren(Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.APN_Kennwort) & "'" & ", " & "APN: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.APN & "'" & ", " & "PIN: '" & Geheimnis_maskieren(Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.PIN) & "']"
                Catch ex As Exception
                End Try
                Me.Log(Text)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Verbindung_Internet_Ende()
        Try
            ' Same telephone check and swallowed errors as Verbindung_Internet_Start.
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("Internet-Verbindungsaufbau abgeschlossen")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Verbindung_Internet_trennen_Start()
        Try
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("Internetverbindung wird getrennt")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Verbindung_Internet_trennen_Ende()
        Try
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("Internetverbindung getrennt")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Verbindung_RTK_Start()
        Try
            ' Both branches build their detail text inside an inner Try, so a failing setting read
            ' still logs the heading.
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Dim Text As String = "RTK-Verbindung wird hergestellt"
                Try
                    Text = Text & Environment.NewLine & "[Benutzer: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripBenutzername & "'" & ", " & "Kennwort: '" & Geheimnis_maskieren(Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripPasswort) & "'" & ", " & "Mountpoint: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripMountPoint & "'" & ", " & "IP: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripIpAdresse & "'" & ", " & "Port: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripPort & "'" & ", " & "Korrektursignal: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.KorrekturSignal.ToString() & "']"
                Catch ex As Exception
                End Try
                Me.Log(Text)
            Else
                Dim Text As String = "GSM-Verbindung wird hergestellt"
                Try
                    ' For the telephone profile, the number is taken from NtripBenutzername, and
                    ' no password, caster address or port is written.
                    Text = Text & Environment.NewLine & "[TelNr: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripBenutzername & "'" & ", " & "Korrektursignal: '" & Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.KorrekturSignal.ToString() & "']"
                Catch ex As Exception
                End Try
                Me.Log(Text)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Verbindung_RTK_Ende()
        Try
            ' Chooses RTK or GSM wording with the same profile check as Verbindung_RTK_Start, so
            ' the start and end messages stay paired.
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("RTK-Verbindungsaufbau abgeschlossen")
            Else
                Log("GSM-Verbindungsaufbau abgeschlossen")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Like the other trennen messages, this logs nothing if the profile check throws.
    ''' </summary>
    Public Sub Verbindung_RTK_trennen_Start()
        Try
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("RTK-Verbindung wird getrennt")
            Else
                Log("GSM-Verbindung wird getrennt")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Verbindung_RTK_trennen_Ende()
        Try
            If Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.Verbindungsart <> RTK_Profil.mögliche_Profilarten.Telefon Then
                Log("RTK-Verbindung getrennt")
            Else
                Log("GSM-Verbindung getrennt")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Delegates to Funktionen. Neither this method nor Init_Verbindungstest below touches
    ''' Logeinträge, so the local list is not cleared when a new test starts.
    ''' </summary>
    Public Sub Log_anzeigen()
        Funktionen.Log_Verbindungstest_anzeigen_GPS()
    End Sub
    Public Sub Init_Verbindungstest()
        Funktionen.Init_Verbindungstest_GPS()
    End Sub
End Class
#End Region
