' Reads, writes and deletes Windows registry values in the machine-wide hive and in the current
' user's hive. A third set of methods puts a fixed application subkey in front of the given path
' and passes the call to the current-user methods. Every public method returns the default or does
' nothing when the path is empty. The prefix helper relies on this, because an empty subpath
' becomes an empty full path instead of the bare application key. Reads always return strings, and
' writing Nothing stores an empty string.
Imports Microsoft.Win32

Public NotInheritable Class Funktionen
    Private Const _RegistryPfad_GEOINT As String = "Software\IXRITRA\GEOINT_Mobile"

#Region "Registry-Zugriff: Alle User"
    Public Shared Function RegRead_LocalMachine(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
        If Pfad = String.Empty Then Return DefaultWert
        ' OpenSubKey opens read-only and yields Nothing for a missing key, which returns the
        ' default without creating the key.
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(Pfad)
            If Key Is Nothing Then Return DefaultWert
            ' GetValue returns DefaultWert when the value name is absent, so the default also
            ' covers a missing value under an existing key; CStr turns a numeric value such as
            ' DWORD 5 into "5".
            Return CStr(Key.GetValue(Feldname, DefaultWert))
        End Using
    End Function

    Public Shared Sub RegWrite_LocalMachine(ByVal Pfad As String, ByVal Feldname As String, ByVal Wert As Object)
        If Pfad = String.Empty Then Return
        ' SetValue rejects a null value, so Nothing is stored as an empty string value.
        If Wert Is Nothing Then Wert = String.Empty
        ' CreateSubKey opens the key writable and creates it, along with any missing parent keys,
        ' if it does not exist.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(Pfad)
            Key.SetValue(Feldname, Wert)
        End Using
    End Sub

    Public Shared Sub RegDelete_LocalMachine(ByVal Pfad As String, Optional ByVal Feldname As String = "")
        If Pfad = String.Empty Then Return
        If Feldname <> String.Empty Then
            Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(Pfad)
                ' Passing False makes deleting a value that does not exist a no-op.
                Key.DeleteValue(Feldname, False)
            End Using
        Else
            ' An empty Feldname removes the whole key with all its subkeys; this overload throws
            ' if the key does not exist.
            Registry.LocalMachine.DeleteSubKeyTree(Pfad)
        End If
    End Sub
#End Region

#Region "Registry-Zugriff: Current User"
    Public Shared Function RegRead_CurrentUser(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
        If Pfad = String.Empty Then Return DefaultWert
        ' Because this read uses CreateSubKey, reading from a missing key creates that key empty
        ' and then returns the default.
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(Pfad)
            Return CStr(Key.GetValue(Feldname, DefaultWert))
        End Using
    End Function

    Public Shared Sub RegWrite_CurrentUser(ByVal Pfad As String, ByVal Feldname As String, ByVal Wert As Object)
        If Pfad = String.Empty Then Return
        If Wert Is Nothing Then Wert = String.Empty
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(Pfad)
            Key.SetValue(Feldname, Wert)
        End Using
    End Sub

    Public Shared Sub RegDelete_CurrentUser(ByVal Pfad As String, Optional ByVal Feldname As String = "")
        If Pfad = String.Empty Then Return
        If Feldname <> String.Empty Then
            Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(Pfad)
                Key.DeleteValue(Feldname, False)
            End Using
        Else
            Registry.CurrentUser.DeleteSubKeyTree(Pfad)
        End If
    End Sub
#End Region

#Region "Registry-Zugriff: GEOINT"
    ''' <summary>
    ''' For example, "Lizenz" becomes the application key followed by "\Lizenz", while "" stays ""
    ''' so the callers return early; Pfad must not be Nothing, because .Length is read.
    ''' </summary>
    Private Shared Function GetRegPfad_GEOINT(ByVal Pfad As String) As String
        If Pfad.Length > 0 Then
            Return _RegistryPfad_GEOINT & "\" & Pfad
        Else
            Return String.Empty
        End If
    End Function

    Public Shared Function RegRead_GEOINT(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
        Return RegRead_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, DefaultWert)
    End Function

    Public Shared Sub RegWrite_GEOINT(ByVal Pfad As String, ByVal Feldname As String, ByVal Wert As Object)
        RegWrite_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, Wert)
    End Sub

    Public Shared Sub RegDelete_GEOINT(ByVal Pfad As String, Optional ByVal Feldname As String = "")
        RegDelete_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname)
    End Sub
#End Region
End Class
