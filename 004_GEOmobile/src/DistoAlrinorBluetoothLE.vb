''' <summary>
''' Bluetooth LE distance-meter driver with a fixed display name. It never opens a connection and
''' closes without work; StreckeAktualisiert rounds a distance to three decimals into Messwert.
''' </summary>
Public Class DistoAlrinorBluetoothLE
    Inherits DistoBasis


    Public Overrides ReadOnly Property DistoName As String
        Get
            Return "Alrinor (Bluetooth 4.0)"
        End Get
    End Property


    Public Overrides Function InitialisiereVerbindung() As Boolean
        Return False

    End Function

    Public Overrides Function SchließeVerbindung() As Boolean
        Return True
    End Function

    Private Sub StreckeAktualisiert(ByVal Strecke As Single)
        Me.Messwert = Global.NorbeTia.Basis.Funktionen.Runden(Strecke, 3)
    End Sub

End Class
