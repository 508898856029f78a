' Stand-in for the Windows CE call GetDeviceUniqueID (coredll.dll): an application-specific device ID,
' the 20-byte SHA-1 of this machine's identity (/etc/machine-id, else the host name) and the application data.
Friend NotInheritable Class NativeMethods

    Friend Shared Function GetDeviceUniqueID(ByVal pbApplicationData() As Byte, ByVal cbApplicationData As Integer, ByVal dwDeviceIDVersion As Integer, ByVal pbDeviceIDOutput() As Byte, ByRef pcbDeviceIDOutput As Integer) As Integer
        Dim Gerät As String = If(IO.File.Exists("/etc/machine-id"), IO.File.ReadAllText("/etc/machine-id").Trim, Environment.MachineName)
        Dim Daten As New List(Of Byte)(Text.Encoding.UTF8.GetBytes(Gerät))
        Daten.AddRange(pbApplicationData.Take(cbApplicationData))
        Dim ID() As Byte = Security.Cryptography.SHA1.Create().ComputeHash(Daten.ToArray)
        Array.Copy(ID, pbDeviceIDOutput, ID.Length)
        pcbDeviceIDOutput = ID.Length
        Return 0
    End Function

End Class
