''' <summary>
''' Supplies three independent static helpers: a table-driven CRC-32 checksum over byte arrays, a
''' lookup between point object type names and their numeric codes, and angle constants. The CRC
''' lookup table is filled once in the shared constructor before any checksum runs. The type-name
''' dictionary is built on first access, and every lookup goes through it.
''' </summary>
Public Class CRC32
    Private Shared table() As UInt32

    Shared Sub New()
        ' Reflected polynomial, so the table is indexed by the low byte and bits shift right.
        Dim kCrcPoly As UInt32 = &HEDB88320UI
        table = New UInt32(255) {}
        Dim [dword] As UInt32 = 0UI

        For i As Integer = 0 To table.Length - 1
            [dword] = CType(i, UInt32)

            ' Eight steps, one per bit of the index byte; each step either shifts or shifts and
            ' XORs the polynomial.
            For count As Integer = 8 To 1 Step -1

                If ([dword] And 1) = 1 Then
                    [dword] = (([dword] >> 1) Xor kCrcPoly)
                Else
                    [dword] >>= 1
                End If
            Next

            table(i) = [dword]
        Next
    End Sub

    <CLSCompliant(False)> _
    Public Overloads Shared Function CalculateBlockCRC32(ByVal ucBuffer() As Byte) As UInt32
        ' Starts at 0 and returns without a final XOR, so an empty buffer yields 0.
        Dim crc32Result As UInt32 = 0UI

        For i As Integer = 0 To ucBuffer.Length - 1
            Dim shift As UInt32 = (crc32Result >> 8) And &HFFFFFFUI
            ' The low byte of the running value XOR the input byte selects the table entry.
            Dim lookup As UInt32 = table(CInt((crc32Result Xor ucBuffer(i)) And 255))
            crc32Result = shift Xor lookup
        Next

        Return crc32Result
    End Function

End Class

Public Class Punktobjektarten
    Private Shared _dictObjektarten As Dictionary(Of String, Integer) = Nothing

    Private Shared ReadOnly Property dictObjektarten() As Dictionary(Of String, Integer)
        Get
            ' Filled only on first use; later calls reuse the same instance.
            If _dictObjektarten Is Nothing Then
                _dictObjektarten = New Dictionary(Of String, Integer)
                _dictObjektarten.Add("AX_Aufnahmepunkt", 13001)
                _dictObjektarten.Add("AX_BesondererBauwerkspunkt", 51011)
                _dictObjektarten.Add("AX_BesondererGebaeudepunkt", 31005)
                _dictObjektarten.Add("AX_BesondererTopographischerPunkt", 61009)
                _dictObjektarten.Add("AX_Grenzpunkt", 11003)
                _dictObjektarten.Add("AX_Lagefestpunkt", 19001)
                _dictObjektarten.Add("AX_Sicherungspunkt", 13002)
                _dictObjektarten.Add("AX_SonstigerVermessungspunkt", 13003)
            End If

            Return _dictObjektarten
        End Get
    End Property

    Public Shared Function Objektarten() As List(Of String)
        Return dictObjektarten.Keys.ToList
    End Function

    Public Shared Function getKennungZuObjekart(ByVal Objektart As String) As String
        Dim intKennung As Integer = 0
        ' Returns the code as text, e.g. "AX_Grenzpunkt" gives "11003"; an unknown name gives
        ' Nothing.
        If dictObjektarten.TryGetValue(Objektart, intKennung) Then
            Return CStr(intKennung)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function getObjektartZuKennung(ByVal Kennung As String) As String
        Dim vKeyPair As KeyValuePair(Of String, Integer)
        For Each vKeyPair In dictObjektarten
            ' CInt throws on non-numeric text; the codes are distinct, so at most one key matches.
            If vKeyPair.Value = CInt(Kennung) Then
                Return vKeyPair.Key
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function ist_bekannte_Objektart(ByVal Objektart As String) As Boolean
        ' Case-sensitive match against the dictionary keys.
        Return Objektarten.Contains(Objektart)
    End Function
End Class

Public Class Konstanten
	Public Const PI_mal_2 As Double = 2 * System.Math.PI
	''' <summary>
	''' Converts radians to gon (400 gon per circle): π/2 × rho = 100.
	''' </summary>
	Public Const rho As Double = 400 / PI_mal_2
End Class
