Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis
Imports MideVo_Controls
Imports Resco.Controls
Imports Resco.Controls.DetailView

Partial Public Class frmPunktmatrix
    Inherits MideVo_Controls.Form

#Region "Property 'Punktwahl_Aktuelle_Position'"
    ''' <summary>
    '''     Property-Position des gewählten Punkts, der gerade in einem Formular geöffnet ist
    ''' </summary>
    ''' <value>Property-Wert des gewählten Punkts, der gerade in einem Formular geöffnet ist</value>
    ''' <returns>
    '''     Property-Wert des gewählten Punkts, der gerade in einem Formular geöffnet ist
    ''' </returns>
    Public ReadOnly Property Punktwahl_Aktuelle_Position() As Integer
        Get
            ' Outside callers can only read this value. Only code inside this class can change it.
            Return _Punktwahl_Aktuelle_Position
        End Get
    End Property
#End Region

#Region "Property 'Punktwahl_Gewählte_Punkte'"
    ''' <summary>
    '''     Punktliste aller Punkte, bei denen eine Flächenberechnung durchgeführt werden soll
    ''' </summary>
    ''' <value>Punktliste aller Punkte, bei denen eine Flächenberechnung durchgeführt werden soll</value>
    ''' <returns>
    '''     Punktliste aller Punkte, bei denen eine Flächenberechnung durchgeführt werden soll
    ''' </returns>
    Public ReadOnly Property Punktwahl_Gewählte_Punkte() As List(Of Gewählter_Punkt)
        Get
            ' The list itself is returned, not a copy, so callers that add or remove entries
            ' change the selection this form holds. ReadOnly only stops the reference from being
            ' replaced from outside.
            Return _Punktwahl_Gewählte_Punkte
        End Get
    End Property
#End Region

#Region "Property 'Spezialmodus_Flächenberechnung_Einzelpunkt'"

    ''' <summary>
    ''' This flag and the multi-point flag below are stored separately. Neither setter checks or
    ''' clears the other, so both can be True at the same time unless callers keep them apart.
    ''' </summary>
    Public Property Spezialmodus_Flächenberechnung_Einzelpunkt() As Boolean
        Get
            Return _Spezialmodus_Flächenberechnung_Einzelpunkt
        End Get
        Set(ByVal value As Boolean)
            _Spezialmodus_Flächenberechnung_Einzelpunkt = value
        End Set
    End Property
#End Region

#Region "Property 'Spezialmodus_Flächenberechnung_mehrere_Punkte'"

    Public Property Spezialmodus_Flächenberechnung_mehrere_Punkte() As Boolean
        Get
            Return _Spezialmodus_Flächenberechnung_mehrere_Punkte
        End Get
        Set(ByVal value As Boolean)
            _Spezialmodus_Flächenberechnung_mehrere_Punkte = value
        End Set
    End Property
#End Region

#Region "Property 'Spezialmodus_Flächenberechnung_Einzelpunkt_Bearbeiten'"
    Public Property Spezialmodus_Flächenberechnung_Einzelpunkt_Bearbeiten_Index() As Integer
        Get
            Return _Spezialmodus_Flächenberechnung_Einzelpunkt_Bearbeiten_Index
        End Get
        Set(ByVal value As Integer)
            ' The value is stored as given with no range check, so negative or out-of-range
            ' indexes are accepted here.
            _Spezialmodus_Flächenberechnung_Einzelpunkt_Bearbeiten_Index = value
        End Set
    End Property
#End Region

#Region "Property 'Sonderfall_TrafoAnzeige_AktivePasspunktnummern'"

    ''' <summary>
    '''     Punktnummern der Passpunkte (nur primäre Punkte) jener Punkte, bei denen eine Transformation aktiv ist
    ''' </summary>
    ''' <value>Punktnummern der Passpunkte (nur primäre Punkte) jener Punkte, bei denen eine Transformation aktiv ist</value>
    Public Property Sonderfall_TrafoAnzeige_AktivePasspunktnummern() As List(Of String)
        Get
            Return _Sonderfall_TrafoAnzeige_AktivePasspunktnummern
        End Get
        Set(ByVal value As List(Of String))
            ' The caller's list reference is kept, not copied, so later changes the caller makes
            ' to that list show up here. Nothing is accepted as well.
            _Sonderfall_TrafoAnzeige_AktivePasspunktnummern = value
        End Set
    End Property

#End Region

#Region "Property 'GPSDevice_Datenspeicher'"

    ''' <summary>
    '''     GPS-Interface, das über frmPunktmatrix an frmGPS übergeben werden kann
    ''' </summary>
    ''' <value>GPS-Interface, das über frmPunktmatrix an frmGPS übergeben werden kann</value>
    ''' <returns>GPS-Interface, das über frmPunktmatrix an frmGPS übergeben werden kann</returns>
    Public Property GPSDevice_Datenspeicher() As Resco.Location.GPS.GpsDevice
        Get
            Return _GPSDevice_Datenspeicher
        End Get
        Set(ByVal value As Resco.Location.GPS.GpsDevice)
            ' The device is stored without any check, so Nothing is accepted. The getter returns
            ' the same object that was set, not a new device.
            _GPSDevice_Datenspeicher = value
        End Set
    End Property
#End Region

End Class
