' Keeps mobile internet settings (APN, PIN, user name, password) as named profiles and moves them
' between a list in memory and Inet.ini in the parameter folder. Loading turns each INI section
' into one profile named after the section. Saving backs up the old file, rebuilds it from an
' empty file and writes one section per profile. The profile named like the tablet-internet
' constant is left out of the file. Errors in either direction are shown in an error dialog and
' are not passed on to the caller.
Imports System.IO
Imports NorbeTia.Basis

Public NotInheritable Class Internetprofil

    Public Profilname As String = "Standard"
    Public APN As String = String.Empty
    Public PIN As String = String.Empty
    Public Benutzername As String = String.Empty
    Public Kennwort As String = String.Empty

    ''' <summary>
    ''' Reserved profile name: a profile with exactly this name counts as the tablet's own internet
    ''' access, and the save method never writes it to Inet.ini.
    ''' </summary>
    Public Const Profilname_ControllerInternet As String = "Internetzugang des Tablets"

    Public ReadOnly Property ist_lokaler_Internetzugang() As Boolean
        Get
            ' Decided only by comparing names, so any profile renamed to this text is treated the
            ' same way.
            Return Profilname = Profilname_ControllerInternet
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Returns the name, so a profile turned into text shows as its name.
        Return Profilname
    End Function

    Public Shared ReadOnly Property Internetprofile_INI_Pfad() As String
        Get
            ' Built from the shared parameter folder on every access, so a change to that folder
            ' takes effect on the next load or save.
            Return IO.Path.Combine(ParameterPfad, "Inet.ini")
        End Get
    End Property

    ''' <summary>
    ''' Im Folgenden werden alle <b>Internetprofile</b> aus der INI-Datei "Inet.ini" geladen.
    ''' </summary>
    ''' <returns>Liste der angelegten Profile als List(Of Internetprofil)</returns>
    Public Shared Function Internetprofile_aus_INI_laden() As System.Collections.Generic.List(Of Internetprofil)
        Dim listGesondeneProfile As New System.Collections.Generic.List(Of Internetprofil)
        Try
            ' A missing file is not an error; the caller gets an empty list.
            If Not File.Exists(Internetprofile_INI_Pfad) Then Return listGesondeneProfile
            Dim objINI As New Nini.Config.IniConfigSource(Internetprofile_INI_Pfad)
            ' Sections are read in file order; each section name becomes Profilname, and the four
            ' keys fill the other fields.
            For i As Integer = 0 To objINI.Configs.Count - 1
                Dim objInternetprofil As New Internetprofil
                objInternetprofil.Profilname = objINI.Configs(i).Name
                objInternetprofil.APN = objINI.Configs(i).GetString("APN")
                objInternetprofil.PIN = objINI.Configs(i).GetString("PIN")
                objInternetprofil.Benutzername = objINI.Configs(i).GetString("Benutzername")
                objInternetprofil.Kennwort = objINI.Configs(i).GetString("Kennwort")

                listGesondeneProfile.Add(objInternetprofil)
            Next
        Catch ex As Exception
            ' After the dialog, the profiles read before the failure are still returned.
            Funktionen.Fehlerdialog(ex, "Fehler beim Laden der GNSS - Internetprofile!")
        End Try

        Return listGesondeneProfile
    End Function

    ''' <summary>
    ''' Speichern der <b>Internetprofile</b>
    ''' </summary>
    ''' <param name="Profile">List(Of Internetprofil), welche alle Internetprofile enthält, die gespeichert werden sollen</param>
    ''' <remarks>Speicherort ist die Datei "Inet.ini"</remarks>
    Public Shared Sub Internetprofile_in_INI_speichern(ByVal Profile As System.Collections.Generic.List(Of Internetprofil))

        Try
            ' Sichern mit Kopie für evtl. Rücksicherung
            If File.Exists(Internetprofile_INI_Pfad) Then
                Dim objDatei As New FileInfo(Internetprofile_INI_Pfad)
                ' An empty existing file is not backed up, so an earlier .bak survives; otherwise
                ' .bak is overwritten on every save.
                If objDatei.Length > 0 Then IO.File.Copy(Internetprofile_INI_Pfad, Internetprofile_INI_Pfad & ".bak", True)
                File.Delete(Internetprofile_INI_Pfad)
            End If
            ' Because the old file was deleted and an empty one created, only the profiles in the
            ' list end up in the file, and any profile left out of the list is dropped.
            IO.File.CreateText(Internetprofile_INI_Pfad).Close()

            Dim objINI As New Nini.Config.IniConfigSource(Internetprofile_INI_Pfad)

            ' ACHTUNG Me.Profile ist schon das richtige Profil, hier muß also nicht mehr genau gematcht werden 
            If Profile IsNot Nothing Then
                For i As Integer = 0 To Profile.Count - 1
                    ' nur die hier vorhandenen (geänderten) Profile verwenden (der Reihe nach)
                    If Profile(i).ist_lokaler_Internetzugang Then Continue For

                    Dim objConfig As Nini.Config.IConfig = objINI.AddConfig(Profile(i).Profilname)
                    objConfig.Set("APN", Profile(i).APN)
                    objConfig.Set("PIN", Profile(i).PIN)
                    objConfig.Set("Benutzername", Profile(i).Benutzername)
                    objConfig.Set("Kennwort", Profile(i).Kennwort)
                Next
            End If

            ' With Profile = Nothing or an empty list, a file without sections is saved; if an
            ' exception occurs after the delete, the .bak copy holds the previous content.
            objINI.Save()
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der GNSS - Internetprofile!")
        End Try
    End Sub


End Class
