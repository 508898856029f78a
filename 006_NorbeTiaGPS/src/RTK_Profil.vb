' Keeps RTK / NTRIP correction-data profiles (access data, mountpoint, server address and port,
' profile type, correction signal) and moves them between a list in memory and RTK.ini in the
' parameter folder. Loading creates one profile per INI section, named after it, and converts the
' stored numbers back into the enums. Saving backs up the old file, rebuilds it from an empty file
' and writes every profile as one section, in list order. Errors are shown in an error dialog and
' are not passed on to the caller.
Imports System.IO
Imports NorbeTia.Basis

Public NotInheritable Class RTK_Profil


    ''' <summary>
    ''' Also used as the INI section name on save and as the text returned by ToString.
    ''' </summary>
    Public Profilname As String = "Standard"
    Public Benutzername As String = String.Empty
    Public Kennwort As String = String.Empty
    Public Mountpoint As String = String.Empty
    ''' <summary>
    ''' IP address and port are kept as text and written and read back unchanged.
    ''' </summary>
    Public IP_Adresse As String = String.Empty
    Public Port As String = String.Empty
    ''' <summary>
    ''' Stored in the INI as its integer value (Internet = 0, Telefon = 1).
    ''' </summary>
    Public Profilart As mögliche_Profilarten = mögliche_Profilarten.Internet
    ''' <summary>
    ''' Has no initializer, so a new profile starts with the enum's zero value; it is saved as an
    ''' integer.
    ''' </summary>
    Public Korrektursignal As GPS_Antenne_Einstellungen.eKorrekturSignal

#Region "Profilart"
    Public Enum mögliche_Profilarten
        Internet
        Telefon
    End Enum
#End Region

    Public Overrides Function ToString() As String
        Return Profilname
    End Function
#Region "Sub's zu Benutzer, um RTK/NTRIP-Profile in der INI-Datei zu speichern"
    Public Shared ReadOnly Property RTK_INI_Pfad() As String
        Get
            ' Built from the shared parameter folder on every access.
            Return IO.Path.Combine(ParameterPfad, "RTK.ini")
        End Get
    End Property

    ''' <summary>
    ''' Im Folgenden werden alle <b>RTK / NTRIP-Profile</b> aus der INI-Datei "RTK.ini" geladen.
    ''' </summary>
    ''' <returns>Liste der angelegten Profile als List(Of RTK_Profil)</returns>
    Public Shared Function RTK_Profile_aus_INI_laden() As System.Collections.Generic.List(Of RTK_Profil)

        Dim listGelesedeneProfile As New System.Collections.Generic.List(Of RTK_Profil)
        Try
            ' A missing file yields an empty list, not an error.
            If Not File.Exists(RTK_INI_Pfad) Then Return listGelesedeneProfile
            Dim objINI As New Nini.Config.IniConfigSource(RTK_INI_Pfad)
            For i As Integer = 0 To objINI.Configs.Count - 1
                Dim objRTK_Profil As New RTK_Profil
                objRTK_Profil.Profilname = objINI.Configs(i).Name
                ' A missing key falls back to "0", which is Internet; for example, "Profilart=1"
                ' gives Telefon. A non-numeric value makes CInt throw, which ends the loop in the
                ' Catch.
                objRTK_Profil.Profilart = CInt(objINI.Configs(i).GetString("Profilart", "0"))
                objRTK_Profil.Benutzername = objINI.Configs(i).GetString("Benutzername")
                objRTK_Profil.Kennwort = objINI.Configs(i).GetString("Kennwort")
                objRTK_Profil.Mountpoint = objINI.Configs(i).GetString("Mountpoint")
                ' The INI keys are "IP" and "Port", which differ from the field names.
                objRTK_Profil.IP_Adresse = objINI.Configs(i).GetString("IP")
                objRTK_Profil.Port = objINI.Configs(i).GetString("Port")
                ' Converted the same way as Profilart: a missing key gives 0, and the number is
                ' assigned to the enum as it is.
                objRTK_Profil.Korrektursignal = CInt(objINI.Configs(i).GetString("Korrektursignal", "0"))

                listGelesedeneProfile.Add(objRTK_Profil)
            Next
        Catch ex As Exception
            ' The profiles read before a failure stay in the list that is returned.
            Funktionen.Fehlerdialog(ex, "Fehler beim Laden der GNSS - RTK - Profile!")
        End Try

        Return listGelesedeneProfile
    End Function


    ''' <summary>
    ''' In der Folge wird die Liste der angelegten <b>RTK / NTRIP-Profile</b> in die "RTK.ini" eingetragen. 
    ''' </summary>
    ''' <param name="Profile">List(Of RTK_Profil), welche alle angelegten RTK-Profile enthält, die gespeichert werden sollen</param>
    ''' <remarks>Speicherort ist die Datei "RTK.ini"</remarks>
    Public Shared Sub RTK_Profile_in_INI_speichern(ByVal Profile As System.Collections.Generic.List(Of RTK_Profil))

        Try
            ' Sichern mit Kopie für evtl. Rücksicherung
            If File.Exists(RTK_INI_Pfad) Then
                Dim objDatei As New FileInfo(RTK_INI_Pfad)
                ' An empty file is not backed up, so an older .bak is kept; otherwise .bak is
                ' overwritten.
                If objDatei.Length > 0 Then IO.File.Copy(RTK_INI_Pfad, RTK_INI_Pfad & ".bak", True)
                File.Delete(RTK_INI_Pfad)
            End If
            ' Rebuilding from an empty file means only the profiles in the list end up in RTK.ini.
            IO.File.CreateText(RTK_INI_Pfad).Close()

            Dim objINI As New Nini.Config.IniConfigSource(RTK_INI_Pfad)
            Dim objConfig As Nini.Config.IConfig

            ' ACHTUNG Me.Profil ist schon das richtige Profil, hier muß also nicht mehr genau gematcht werden 
            If Profile IsNot Nothing Then
                ' Unlike the internet profiles, no entry is skipped; each profile becomes one
                ' section, in list order.
                For i As Integer = 0 To Profile.Count - 1
                    objConfig = objINI.AddConfig(Profile(i).Profilname)
                    ' Enums are written as integers so the load method can read them back with
                    ' CInt.
                    objConfig.Set("Profilart", Convert.ToInt32(Profile(i).Profilart))
                    objConfig.Set("Benutzername", Profile(i).Benutzername)
                    objConfig.Set("Kennwort", Profile(i).Kennwort)
                    objConfig.Set("Mountpoint", Profile(i).Mountpoint)
                    objConfig.Set("IP", Profile(i).IP_Adresse)
                    objConfig.Set("Port", Profile(i).Port)
                    objConfig.Set("Korrektursignal", Convert.ToInt32(Profile(i).Korrektursignal))
                Next
            End If

            ' With Profile = Nothing or an empty list, a file without sections is written.
            objINI.Save()
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der GNSS - RTK - Profile!")
        End Try
    End Sub

#End Region

End Class
