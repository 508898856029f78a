''' <summary>
''' Shared helpers for Alrinor instruments: they map numeric error codes to German messages,
''' translate English prism names into German display names, and pull the return code out of a reply
''' line that starts with "%R1P". A code returned by RC_bilden, such as 1285, can be passed to
''' Text_zu_Fehlercode.
''' </summary>
Public NotInheritable Class Alrinor

  Public Shared Function Text_zu_Fehlercode(ByVal Fehlernummer As Integer) As String

    Select Case Fehlernummer
      Case 1285
        Return "Fehler bei Streckenmessung!"
      Case 1284, 1283
        Return "Neigungssensor außerhalb der Toleranz!"
    End Select

    Return String.Empty

  End Function

  Public Shared Function Prismenbezeichnung_übersetzen(ByVal Bezeichnung As String) As String

    Select Case Bezeichnung.ToLower.Trim
      Case "alrinor circ prism"
        Return "Alrinor Rundprisma"
      Case "alrinor mini prism"
        Return "Alrinor Miniprisma"
      Case "alrinor refl tape"
        Return "Alrinor Refl. Folie"
      Case "alrinor 360 prism"
        Return "Alrinor 360° Prisma"
      Case "alrinor mini 360"
        Return "Alrinor Mini 360°"
      Case "alrinor mini 0"
        Return "Alrinor Mini 0mm"
      Case "alrinor hds target"
        Return "Alrinor HDS Ziel"
    End Select

    ' Unknown names come back exactly as passed in, without the lowercasing or trimming used for
    ' the match.
    Return Bezeichnung

  End Function

#Region "RC bilden"

  Public Shared Function RC_bilden(ByVal hStatus As String) As Integer
    Dim hIndex, hIndex2 As Integer

    If hStatus.StartsWith("%R1P") = True Then
      hIndex = hStatus.IndexOf(":")
      If hIndex > 0 Then
        ' Appending a comma guarantees there is one after the colon, so a code in the last field
        ' is still cut out: "%R1P,0,0:1285" becomes "%R1P,0,0:1285," and yields 1285.
        hStatus = hStatus & ","
        hIndex2 = hStatus.IndexOf(",", hIndex)
        If hIndex2 > 0 Then
          hIndex = hIndex + 1
          Return CInt(Val(hStatus.Substring(hIndex, hIndex2 - hIndex)))
        End If
      End If

    End If

    ' -1 means the line lacked the prefix or a colon; a non-numeric field is not caught here,
    ' because Val turns it into 0.
    Return -1

  End Function

#End Region


End Class
