' Builds checksummed command lines: the command text, then its characters XORed into a zero-padded
' three-digit decimal (for "AB", 65 Xor 66 gives "003"), then Chr(3) and CRLF.
Option Strict On
Public NotInheritable Class SELVATRO

  Public Shared Function Generiere_Befehl(ByVal Befehl As String) As String

    Return Befehl & Generiere_BCC(Befehl) & Chr(3) & ControlChars.CrLf

  End Function

  Public Shared Function Generiere_BCC(ByVal msg As String) As String

    Dim Checksumme As Integer

    For i As Integer = 0 To msg.Length - 1
      Checksumme = Checksumme Xor Asc(msg.Substring(i, 1))
    Next

    Return Checksumme.ToString.PadLeft(3, "0"c)

  End Function

End Class
