' Keeps the measuring tool's settings as shared state: the reference point, the number of decimal
' places and three read-only offsets. Laden fills them from a local-machine registry key and from
' AlrinorCS20Disto.getDistoEDMOffsets. Speichern writes back only the reference point and the
' decimal places; the offsets are never written. Both methods go through private helpers that open
' or create the same key on every call.
Imports Microsoft.Win32

Public Class Einstellungen

    Public Enum eReferenz
        Hinten = 0
        Vorne = 1
        Mitte = 2
    End Enum

    Private Const _RegistryPfad_GEOINT As String = "Software\IXRITRA\GEOINT_Mobile"

    ''' <summary>
    ''' Hinten (0) stays in effect until Laden reads a stored value.
    ''' </summary>
    Private Shared _Referenz As eReferenz = eReferenz.Hinten
    Public Shared Property Referenz() As eReferenz
        Get
            Return _Referenz
        End Get
        Set(ByVal value As eReferenz)
            _Referenz = value
        End Set
    End Property

    Private Shared _Nachkommastellen As Integer = 3
    Public Shared Property Nachkommastellen() As Integer
        Get
            Return _Nachkommastellen
        End Get
        Set(ByVal value As Integer)
            _Nachkommastellen = value
        End Set
    End Property

    Private Shared _Offset_Vorne As Double
    Public Shared ReadOnly Property Offset_Vorne() As Double
        Get
            Return _Offset_Vorne
        End Get
    End Property

    Private Shared _Offset_Mitte As Double
    Public Shared ReadOnly Property Offset_Mitte() As Double
        Get
            Return _Offset_Mitte
        End Get
    End Property

    Private Shared _Offset_Hinten As Double
    Public Shared ReadOnly Property Offset_Hinten() As Double
        Get
            Return _Offset_Hinten
        End Get
    End Property

    Public Shared Sub Laden()
        'Laden der Offsetwerte
        Try
            ' Registry values come back as strings, and CInt throws on non-numeric text. The catch
            ' then also skips the next line, so Nachkommastellen keeps its earlier value. CType
            ' does no range check, so a stored 5 becomes an eReferenz with no named member.
            Referenz = CType(CInt(RegRead_LocalMachine("CS20Disto_Offset", "0")), eReferenz)
            Nachkommastellen = CInt(RegRead_LocalMachine("CS20Disto_NKS", "3"))
        Catch ex As Exception

        End Try

        'Laden der Offsetwerte
        Try
            ' The three offset fields are passed to this call, and nothing else in this class
            ' assigns them, so they stay 0 if the call fails.
            AlrinorCS20Disto.getDistoEDMOffsets(_Offset_Vorne, _Offset_Hinten, _Offset_Mitte)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Nothing here catches errors, so registry failures reach the caller. Integers are stored, for
    ''' example Vorne as 1, which RegRead later returns as "1".
    ''' </summary>
    Public Shared Sub Speichern()
        'Speichern
        RegWrite_LocalMachine("CS20Disto_Offset", CInt(Referenz))
        RegWrite_LocalMachine("CS20Disto_NKS", Nachkommastellen)
    End Sub

    'Defaultwert mit Leerstring initilisieren
    Private Shared Function RegRead_LocalMachine(ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
        Dim _RegistryPfad As String = GetRegPfad_GEOINT(_RegistryPfad_GEOINT)

        Dim RegWinSetup As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it if it is missing, so a first run gets the
        ' defaults instead of failing.
        RegWinSetup = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(_RegistryPfad)
        Return CStr(RegWinSetup.GetValue(Feldname, DefaultWert))
    End Function

    Private Shared Sub RegWrite_LocalMachine(ByVal Feldname As String, ByVal Wert As Object)
        Dim _RegistryPfad As String = GetRegPfad_GEOINT(_RegistryPfad_GEOINT)
        Dim RegWinSetup As Microsoft.Win32.RegistryKey
        ' SetValue rejects Nothing, so a missing value is stored as an empty string.
        If Wert Is Nothing Then Wert = String.Empty
        RegWinSetup = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(_RegistryPfad)
        RegWinSetup.SetValue(Feldname, Wert)
    End Sub

    Private Shared Function GetRegPfad_GEOINT(ByVal Pfad As String) As String
        If Pfad.Length > 0 Then
            ' Called with the constant itself, so the key is
            ' "Software\IXRITRA\GEOINT_Mobile\Software\IXRITRA\GEOINT_Mobile".
            Return _RegistryPfad_GEOINT & "\" & Pfad
        Else
            ' An empty argument gives an empty path, not the bare base key.
            Return String.Empty
        End If
    End Function

End Class
