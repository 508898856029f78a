Partial Public Class frmMain

    ''' <summary>
    ''' Creates and starts the device's internal GPS. If there is none or it cannot be started,
    ''' the field stays Nothing and the position display falls back to the antenna.
    ''' </summary>
    Private Sub GPS_intern_initialisieren()
        Try
            _GPSDevice_Datenspeicher = Resco.Location.GPS.GpsDevice.Create()
            _GPSDevice_Datenspeicher.Start()
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Internes GPS konnte nicht gestartet werden.", False)
            _GPSDevice_Datenspeicher = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stops the internal GPS; with Freigeben the device is released and created anew at the
    ''' next activation.
    ''' </summary>
    Private Sub GPS_intern_deinitialisieren(ByVal Freigeben As Boolean)
        If _GPSDevice_Datenspeicher Is Nothing Then Exit Sub
        Try
            _GPSDevice_Datenspeicher.Stop()
            If Freigeben Then
                _GPSDevice_Datenspeicher.Dispose()
                _GPSDevice_Datenspeicher = Nothing
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Internes GPS konnte nicht beendet werden.", False)
        End Try
    End Sub

End Class
