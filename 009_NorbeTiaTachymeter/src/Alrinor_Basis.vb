' Reads and sets the instrument's reflector (prism) configuration and reads the ppm value, each
' through one request/reply exchange over the interface manager: a "%R1Q,<code>:<args>" line is
' sent and one reply line is received. Prismenliste collects standard types by calling GetPrismDef
' for each numbered slot, then adds user prisms from Prismenliste_aus_XML through slot 9. For slot
' 9, GetPrismDef first asks GetUserPrismDef_Additionskonstante whether the instrument knows that
' name. gewähltes_Prisma reads the active type and hands it back to GetPrismDef, so its result is
' built the same way as a list entry. wähle_Prisma uses the ID and, for type 9, the
' Additionskonstante text of such an entry.
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter.Parameter

''' <summary>
''' Alrinor GeoCOM-style commands ("%R1Q,&lt;code&gt;:&lt;args&gt;") for prism lists, prism selection
''' and ppm. Replies are judged by Alrinor.RC_bilden, where "0" means success.
''' </summary>
Public MustInherit Class Alrinor_Basis
    Inherits Tachymeter_Basis

    ''' <summary>
    ''' Timeout in ms for every send and receive in this class except PPM, which uses 5000 ms.
    ''' </summary>
    Dim _Timeout_ms As Integer = 30000

    Public Overrides Function Prismenliste() As List(Of Prisma_aus_XML)
        Dim Prismen As New List(Of Prisma_aus_XML)
        Dim Prisma As Prisma_aus_XML
        ' Slot 9 is also queried here with an empty name, which GetPrismDef answers with Nothing.
        ' Slots 10 to 12 are sent as ordinary 17023 requests and are kept only if they yield a
        ' valid entry.
        For i As Integer = 0 To 12
            Prisma = GetPrismDef(i, "")
            If Prisma IsNot Nothing Then
                Prismen.Add(Prisma)
            End If
        Next
        '' Eigene Prismentypen einfügen
        For Each Prisma In Prismenliste_aus_XML
            Dim Prisma9 As Prisma_aus_XML = GetPrismDef(9, Prisma.Bezeichnung)
            If Prisma9 IsNot Nothing Then
                Prismen.Add(Prisma9)
            End If
        Next


        ' Callers get Nothing rather than an empty list when no slot answered.
        If Prismen.Count = 0 Then
            Return Nothing
        Else
            Return Prismen
        End If
    End Function

    Private Function GetPrismDef(ByVal Prismentyp As Integer,
    Optional ByVal Prismenbezeichnung As String = "") As Prisma_aus_XML
        Try
            If Not SchnittstellenManager_Öffnen(True) Then Return Nothing

            Dim Meldung As String = String.Empty
            ' Any type other than 9 is queried by number. Type 9 is checked by name, because its
            ' data lives under the user-defined name.
            If Prismentyp <> 9 Then
                '--------------------
                '' alle Standardprismentypen 0 bis 8 abarbeiten
                '--------------------
                '' Prismentyp abfragen
                If Not SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17023:" & CStr(Prismentyp) & vbCrLf, _Timeout_ms) Then Exit Try
                If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then
                    If Alrinor.RC_bilden(Meldung) = "0" Then
                        ' Example: the reply "%R1P,0,0:RC,a,b,c" splits into six fields, with
                        ' field 3 = a and field 4 = b. Any other field count is ignored, and the
                        ' method returns Nothing.
                        Dim erg() As String = Meldung.Split(",")
                        If erg.Length = 6 Then
                            Dim Prisma As New Prisma_aus_XML
                            ' Field 3, without quotes and the U+00B0 character, is passed through
                            ' Prismenbezeichnung_übersetzen and stored in Additionskonstante.
                            ' Field 4 goes to Bezeichnung as it stands.
                            Prisma.Additionskonstante = Alrinor.Prismenbezeichnung_übersetzen(erg(3).Trim.Replace("""", String.Empty).Replace(ChrW(&HB0), String.Empty).Trim)
                            Prisma.Bezeichnung = erg(4).Trim
                            Prisma.ID = CStr(Prismentyp)

                            If IsNumeric(Prisma.Bezeichnung) Then
                                Prisma.Bezeichnung = CStr(Runden(Convert.ToDouble(Prisma.Bezeichnung.Replace(".", ",")), 4))
                            End If

                            ' An entry whose translated field 3 is blank is dropped.
                            If Prisma.Additionskonstante Is Nothing OrElse Prisma.Additionskonstante.Trim = String.Empty Then
                                Return Nothing
                            End If
                            Return Prisma
                        End If
                    End If
                End If
            Else
                '--------------------
                '' neue eigene Eingaben möglich
                '--------------------
                If Prismenbezeichnung IsNot Nothing AndAlso Prismenbezeichnung.Trim <> String.Empty Then
                    '' jetzt feststellen, ob der Prismenname korrekt angelegt wurde
                    Dim dblAdditionskonstante As Double = GetUserPrismDef_Additionskonstante(Prismenbezeichnung)
                    ' Double.MinValue is the "not found or failed" marker returned by
                    ' GetUserPrismDef_Additionskonstante.
                    If dblAdditionskonstante <> Double.MinValue Then
                        Dim Prisma As New Prisma_aus_XML
                        ' The two properties are filled the other way round from the standard
                        ' branch: the user name goes into Additionskonstante and the rounded
                        ' constant into Bezeichnung. wähle_Prisma sends Additionskonstante back as
                        ' the name for type 9.
                        Prisma.Additionskonstante = Prismenbezeichnung
                        Prisma.Bezeichnung = CStr(Runden(dblAdditionskonstante, 4))
                        Prisma.ID = CStr(Prismentyp)
                        Return Prisma
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are only logged, so a failing slot yields Nothing instead of stopping
            ' Prismenliste.
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Abfrage von Prismentyp " & CStr(Prismentyp), False)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the instrument with request 17033 for the quoted prism name. It returns field 3 of a
    ''' six-field reply with return code 0, or Double.MinValue in every other case, including
    ''' exceptions.
    ''' </summary>
    Private Function GetUserPrismDef_Additionskonstante(ByVal Prismenbezeichnung As String) As Double
        Try
            If Not SchnittstellenManager_Öffnen(True) Then Return Double.MinValue

            Dim Meldung As String = String.Empty
            If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17033:""" & Prismenbezeichnung & """" & vbCrLf, _Timeout_ms) Then
                If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then

                    If Alrinor.RC_bilden(Meldung) = "0" Then
                        Dim erg() As String = Meldung.Split(",")
                        ''%R1Q,17023:0,kein(Standard)Prisma,0.0000,-34.4,-30.0
                        ''    <RC>            <Data: Prisma-Typ, 
                        ''                               Bezeichnung, > Addiotionskonstante
                        ''                               Korrektionswerte Richtung und Neigung>
                        If erg.Length = 6 AndAlso IsNumeric(erg(3)) Then
                            ' Same dot-to-comma step as in GetPrismDef, so field 3 is parsed as a
                            ' decimal under the current culture.
                            Return Convert.ToDouble(erg(3).Replace(".", ","))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are swallowed and fall through to the Double.MinValue result. The
            ' debugger is stopped only while one is attached.
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        Return Double.MinValue

    End Function


    ''' <summary>
    ''' Returns Nothing when the port cannot be opened, when any exchange fails or when the reply is
    ''' malformed. Otherwise it returns GetPrismDef's entry for the active type.
    ''' </summary>
    Public Overrides Function gewähltes_Prisma() As Prisma_aus_XML
        Try
            If Not SchnittstellenManager_Öffnen(True) Then Return Nothing

            '' Prismentyp abfragen
            If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17009:" & vbCrLf, _Timeout_ms) Then
                Dim Meldung As String = String.Empty
                If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then
                    ' The active type is the fourth comma field, so exactly four fields are
                    ' required. Example: "%R1P,0,0:0,9" gives type 9.
                    If Alrinor.RC_bilden(Meldung) = 0 Then
                        Dim erg() As String = Meldung.Split(",")
                        ''%R1Q,17009:0,Prisma,0.0000
                        ''    <RC>     <Value: Prisma-Typ, Korrektionswert>
                        If erg.Length = 4 Then
                            Dim Prismentyp As String = erg(3)
                            If IsNumeric(Prismentyp) Then
                                ' Type 9 needs a second request (17031), because the active user
                                ' prism is identified by name, not by number.
                                If CDbl(Prismentyp) = 9 Then
                                    If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17031:" & vbCrLf, _Timeout_ms) Then
                                        If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then
                                            If Alrinor.RC_bilden(Meldung) = 0 Then
                                                Dim erg2() As String = Meldung.Split(",")
                                                '' Prismentypen von 0 bis 9 abfragen. 9 = gewähltes eigene Prisma 
                                                ''%R1Q,17031:<Ptyp>,<Stationsable>,<TgeA>,<TgeE>,<PrimN9>
                                                ''    <RC>  <Value: PrismaTyp, 
                                                ''                    0 = Dreiprisma, 1 = Einzelprisma: actS =0,
                                                ''                    actTgeA, actTgeE, "actPrimNz">
                                                If erg2.Length = 5 Then
                                                    '' 17024: Prismentyp nur xyzPrima und Prismenversch. abfragen
                                                    '' 17025: ganzes Prismenmodell (xyzPrima, xyzPrimD excl Versch.) abfragen
                                                    '' 17033: <Data: NewPrimaN9,NewPrisD,NewPrism>
                                                    ''%R1Q,17031:<Prim-Typ>,<Data: 0 = Dreiprisma, 1 = Einzelprisma>,
                                                    '' <Data: Prismenbezeichnung,Prismenname,Prismendurchmesser>
                                                    ''    <RC>  <ActPtyp: 9 = var. P>,<0 = Dreiprisma, 1 = Einzelprisma>
                                                    '' , <actPrimN9> "-17.5" , "Prisma" ,"58.4" 
                                                    Dim Prismenbezeichnung As String = String_entferne_nicht_druckbare_Zeichen(erg2(4).Replace("""", "").Trim).Trim
                                                    ' The fifth field of the 17031 reply is the prism
                                                    ' name, with quotes and non-printable characters
                                                    ' removed. GetPrismDef then confirms that name
                                                    ' through 17033.
                                                    Return GetPrismDef(CInt(Prismentyp), Prismenbezeichnung)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    '--------------------
                                    '' Prismentyp abfragen
                                    '--------------------
                                    Return GetPrismDef(CInt(Prismentyp), "")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Abfrage des aktiven Prismentyps!", False)
        End Try

        Return Nothing
    End Function

    Public Overrides Function wähle_Prisma(ByVal Prisma As Prisma_aus_XML) As Boolean
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        ' Prisma.ID must be an integer string. CInt throws on anything else, and no handler here
        ' catches it.
        Select Case CInt(Prisma.ID)
            Case 9
                '--------------------
                '' eigenes Prisma mit einer eingetragenen Additionskonstante auswählen
                '--------------------
                ''             %R1Q, 17030:9, "<new actPrimN9>" 
                ''    CONTROL <RC>  <Data: PrismenTyp> , <Data: var. P Name>
                '' <new actPrimN9> "-17.5"
                If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17030:9,""" & Prisma.Additionskonstante & """" & vbCrLf, _Timeout_ms) Then
                    Dim Meldung As String = String.Empty
                    If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then
                        If Alrinor.RC_bilden(Meldung) = 0 Then
                            Return True
                        End If
                    End If
                End If
            Case Else
                '--------------------
                '' Prismentyp 0 bis 8 auswählen
                '--------------------
                If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17008:" & CStr(CInt(Prisma.ID)) & vbCrLf, _Timeout_ms) Then
                    Dim Meldung As String = String.Empty
                    If SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms) Then
                        If Alrinor.RC_bilden(Meldung) = 0 Then
                            Return True
                        End If
                    End If
                End If

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns 0.0 whenever the port cannot be opened, the exchange fails, the reply does not have
    ''' exactly four comma fields, or conversion throws.
    ''' </summary>
    Public Overrides Function PPM() As Double
        '' Close /precise ppm handling
        Dim Ret_val As Double = 0.0

        Try
            If Not SchnittstellenManager_Öffnen(True) Then Return 0.0

            ' This exchange uses a fixed 5000 ms timeout instead of _Timeout_ms.
            If SchnittstellenManager_sende_Daten(vbLf & "%R1Q,2151:" & vbCrLf, 5000) Then
                Dim Meldung As String = String.Empty
                '' Rückgabe from Alrinor:
                '' %R1P,0,0:12,23,128
                If SchnittstellenManager_empfange_Daten(Meldung, 10, 5000) Then
                    ' The return code is not checked. The value is simply taken from the fourth
                    ' comma field.
                    Dim Felder() As String = Meldung.Split(",")
                    ''"%R1P,0,0:12,23,128"
                    ''    rc  zeilennummer  rc, ppm, kennwort
                    If Felder.Length = 4 Then
                        '' jetzt den verbleibende Text evtl. von CrLf befreien
                        If Felder(3).Contains(Environment.NewLine) Then
                            ' Only the part before the line break is converted, after the same
                            ' dot-to-comma replacement as elsewhere.
                            Ret_val = Convert.ToDouble(Felder(3).Split(Environment.NewLine)(0).Replace(".", ","))
                        Else
                            Ret_val = Convert.ToDouble(Felder(3).Replace(".", ","))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        Return Ret_val
    End Function


End Class
