''' <summary>
''' GSI distance-meter driver whose Thread_Daten runs on the background thread the base class
''' starts, polling every 100 ms while Datenthread_aktiv is set and the link is up. Waiting bytes
''' are read in 100 ms steps until a carriage return arrives, then trimmed; blank or "?" records are
''' ignored. A record starting with "31" is acknowledged with "cfm" plus CRLF, and then the unit
''' code (characters 4-5) selects the scale for the nine characters from index 6. For example,
''' "31..00+00012345" gives unit "00" and 12345 / 1000 = 12.345 m. Other records and unknown units
''' show a message box, and any exception is swallowed so polling continues.
''' </summary>
Public Class DistoAlrinorGSI
    Inherits DistoBasis


    ' Connect to Disto with GSI 9 

    Private Const TRM As String = ((ChrW(13) & ChrW(10)))

    Public Overrides ReadOnly Property DistoName As String
        Get
            Return "Alrinor GSI"
        End Get
    End Property

    Public Overrides Sub Thread_Daten()
        While Datenthread_aktiv
            Try
                Threading.Thread.Sleep(100)

                If Not Bluetooth_ist_verbunden() Then
                    Continue While
                End If

                If Me.Schnittstelle_Bluetooth.BluetoothClient.Available > 0 Then
                    Dim MesswertGSI As String = String.Empty
                    Dim newdata As String
                    While Not MesswertGSI.Contains(Chr(13))
                        newdata = String.Empty
                        Bluetooth_empfange_Daten(newdata)
                        MesswertGSI &= newdata
                        ' ininitiale Verzögerung, damit die Messdaten vollständig empfangen werden können. Nicht unter 100 gehen!
                        System.Threading.Thread.Sleep(100)
                    End While

                    MesswertGSI = MesswertGSI.Trim
                    ' 31..0+ 99999999+1A , Strecke 0,001m
                    If MesswertGSI <> String.Empty AndAlso MesswertGSI <> "?" Then
                        If MesswertGSI.StartsWith("31") Then
                            Bluetooth_sende_Daten("cfm" & TRM, 2000)
                            Dim Einheit As String = MesswertGSI.Substring(4, 2)
                            If Einheit = "00" OrElse Einheit = "04" Then ' Meter
                                Messwert = Convert.ToInt32(MesswertGSI.Substring(6, 9)) / 1000.0 'Meter
                            ElseIf Einheit = "05" Then ' Fuß
                                Messwert = Convert.ToInt32(MesswertGSI.Substring(6, 9)) / 100.0 'Fuß
                            ElseIf Einheit = "06" Then ' Zoll
                                Messwert = Convert.ToInt32(MesswertGSI.Substring(6, 9)) / 10000.0 'Zoll
                            Else
                                Messagebox_mit_Standardbuttons_anzeigen("Strecke kann nicht ausgewertet werden:" & Environment.NewLine & Environment.NewLine & MesswertGSI, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            End If
                        Else
                            Messagebox_mit_Standardbuttons_anzeigen("Strecke kann nicht ausgewertet werden:" & Environment.NewLine & Environment.NewLine & MesswertGSI, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                        End If

                    End If
                End If

            Catch ex As Exception

            End Try
        End While
    End Sub

End Class
