' Models a survey point with a number, attribute codes and lists of position (Lage) and height
' (Höhe) records, and stores it through SQL_Datenbankzugriff. Setting Punktnummer also derives a
' decimal sort key. The lookup methods pick records by their status string. The "nur_aktuell"
' variants prefer entries that are not marked as alt. Speichern writes the point row first and
' uses the ID it gets back to rewrite every Lage and Höhe inside one transaction, optionally after
' removing duplicate non-alt statuses.
Option Explicit On
Option Strict On

Imports NorbeTia.Basis


Public NotInheritable Class Punkt
    ''' <summary>
    ''' -1 marks a point that has not been stored yet; Speichern treats an ID above 0 at entry as an
    ''' existing row whose Lagen and Höhen must be deleted before they are written again.
    ''' </summary>
    Public ID As Integer = -1
    Private _Punktnummer As String = String.Empty
    Private _Punktnummer_für_Sortierung As Decimal
    Public Property Punktnummer As String
        Get
            Return _Punktnummer
        End Get
        Set(ByVal value As String)
            If value Is Nothing OrElse value = String.Empty Then
                _Punktnummer = String.Empty
                ' Nothing assigned to a Decimal is 0, so points without a number get a sort key of
                ' 0.
                _Punktnummer_für_Sortierung = Nothing
            Else
                _Punktnummer = value
                ' Dots are turned into commas because Convert.ToDecimal parses with the current
                ' culture; under a comma-decimal culture "12.5" becomes "12,5" and then 12.5.
                ' Non-numeric text throws a FormatException from the setter, and the field has
                ' already been changed by then.
                _Punktnummer_für_Sortierung = Convert.ToDecimal(value.Replace(".", ","))
            End If
        End Set
    End Property
    Public ReadOnly Property Punktnummer_Decimal As Decimal
        Get
            Return _Punktnummer_für_Sortierung
        End Get
    End Property
    Public Symbolcode As String = String.Empty
    Public ALKIS_Objektart As String = String.Empty
    Public ALKIS_Abmarkung As String = String.Empty
    Public Tag As String = Nothing
    Public Höhen As New List(Of Höhe)
    Public Lagen As New List(Of Lage)

    Public Function Kopie() As Punkt
        Dim neuer_Punkt As New Punkt
        neuer_Punkt.ALKIS_Abmarkung = ALKIS_Abmarkung
        neuer_Punkt.ALKIS_Objektart = ALKIS_Objektart
        neuer_Punkt.ID = ID
        neuer_Punkt.Punktnummer = Punktnummer
        neuer_Punkt.Symbolcode = Symbolcode
        ' The constructor has already added one empty Lage, so clearing stops the copy from
        ' carrying it in addition to the source's Lagen; Höhen starts empty and needs no clear.
        neuer_Punkt.Lagen.Clear()
        neuer_Punkt.Lagen.AddRange(Lagen)
        neuer_Punkt.Höhen.AddRange(Höhen)
        Return neuer_Punkt
    End Function

    ''' <summary>
    ''' Returns Nothing if no Lage has this status, otherwise the first match, unless a later match
    ''' is not alt, in which case that later one wins. Example: [A alt, B not alt] returns B; [A not
    ''' alt, B alt] returns A.
    ''' </summary>
    Public Function Lage_zu_LST_nur_aktuell(ByVal LST As String) As Lage
        Dim ltmpLage As Lage = Nothing
        For i As Integer = 0 To Lagen.Count - 1
            If Lagen(i).Lagestatus = LST Then
                If ltmpLage Is Nothing Then
                    ltmpLage = Lagen(i)
                Else
                    If Not Lagen(i).ist_Alt_Lage Then
                        Return Lagen(i)
                    End If
                End If
            End If
        Next
        Return ltmpLage
    End Function

    Public Function Höhe_zu_HST_nur_aktuell(ByVal HST As String) As Höhe
        Dim ltmpHöhe As Höhe = Nothing
        For i As Integer = 0 To Höhen.Count - 1
            If Höhen(i).Höhenstatus = HST Then
                If ltmpHöhe Is Nothing Then
                    ltmpHöhe = Höhen(i)
                Else
                    If Not Höhen(i).ist_Alt_Höhe Then
                        Return Höhen(i)
                    End If
                End If
            End If
        Next
        Return ltmpHöhe
    End Function


    ''' <summary>
    ''' Returns Nothing rather than an empty list when no status matches, so callers must test for
    ''' Nothing before using the result.
    ''' </summary>
    Public Function Lagen_zu_LST(ByVal LST As String) As List(Of Lage)
        Dim lrückgabeliste As New List(Of Lage)
        For i As Integer = 0 To Lagen.Count - 1
            If Lagen(i).Lagestatus = LST Then
                lrückgabeliste.Add(Lagen(i))
            End If
        Next
        If lrückgabeliste.Count = 0 Then Return Nothing
        Return lrückgabeliste
    End Function
    Public Function Höhen_zu_HST(ByVal HST As String) As List(Of Höhe)
        Dim lrückgabeliste As New List(Of Höhe)
        For i As Integer = 0 To Höhen.Count - 1
            If Höhen(i).Höhenstatus = HST Then
                lrückgabeliste.Add(Höhen(i))
            End If
        Next
        If lrückgabeliste.Count = 0 Then Return Nothing
        Return lrückgabeliste
    End Function

    ''' <summary>
    ''' Walks the list backwards so RemoveAt does not shift entries that are still to be visited. As
    ''' a result, the last non-alt entry for each status is kept and earlier ones are removed; alt
    ''' entries are never touched.
    ''' </summary>
    Private Sub NEU_Lagen_und_Höhen_Doppelung_prüfen()
        If Lagen.Count > 0 Then
            Dim Zwischenliste As New List(Of String)
            For i As Integer = Lagen.Count - 1 To 0 Step -1
                If Not Lagen(i).ist_Alt_Lage Then
                    If Not Zwischenliste.Contains(Lagen(i).Lagestatus) Then
                        Zwischenliste.Add(Lagen(i).Lagestatus)
                    Else
                        Lagen.RemoveAt(i)
                    End If
                End If
            Next
        End If
        If Höhen.Count > 0 Then
            Dim Zwischenliste As New List(Of String)
            For i As Integer = Höhen.Count - 1 To 0 Step -1
                If Not Höhen(i).ist_Alt_Höhe Then
                    If Not Zwischenliste.Contains(Höhen(i).Höhenstatus) Then
                        Zwischenliste.Add(Höhen(i).Höhenstatus)
                    Else
                        Höhen.RemoveAt(i)
                    End If
                End If
            Next
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        ' A new point always starts with one empty Lage, which Kopie relies on when it clears the
        ' list.
        Lagen.Add(New Lage)
    End Sub

    Function Speichern(Optional ByVal mit_Lagen As Boolean = True, _
                       Optional ByVal mit_Höhen As Boolean = True, _
                       Optional ByVal SQL_Datenbankzugriff As SQL_Datenbankzugriff = Nothing, _
                       Optional ByVal LST_HST_Doppelung_prüfen As Boolean = True, _
                       Optional ByVal IDs_aktualisieren As Boolean = True) As Boolean
        ' Set only when this call opened the transaction, so commit and rollback are skipped when
        ' a caller's transaction is already running and the caller stays in charge of it.
        Dim im_Aufruf_Transaction_begonnen As Boolean = False
        If SQL_Datenbankzugriff Is Nothing Then SQL_Datenbankzugriff = Globale_Objekte.SQL_Datenbankzugriff
        Dim PunktID_vor_Speichern As Integer = ID
        Try
            If Not SQL_Datenbankzugriff.Transaction_Aktiv Then
                im_Aufruf_Transaction_begonnen = True
                SQL_Datenbankzugriff.Transaction_Begin()
            End If

            ' setPunkt returns the stored row's ID; a value of 0 or below is treated as failure
            ' and goes to the else branch.
            ID = SQL_Datenbankzugriff.setPunkt(Me)
            If ID > 0 Then
                If LST_HST_Doppelung_prüfen Then
                    If mit_Lagen OrElse mit_Höhen Then NEU_Lagen_und_Höhen_Doppelung_prüfen()
                End If
                If mit_Lagen Then
                    ' A point that already had an ID before this call may have old rows, and these
                    ' are removed so the rewrite below does not duplicate them.
                    If PunktID_vor_Speichern > 0 Then SQL_Datenbankzugriff.deleteLagen(ID)
                    If LST_HST_Doppelung_prüfen Then
                        Dim Liste_eingetragene_Alt_Lagen As New List(Of String)
                        For i As Integer = 0 To Lagen.Count - 1
                            With Lagen(i)
                                ' Only the first alt Lage per status that was actually stored (its
                                ' ID came back above 0) is written; later alt entries with the
                                ' same status are skipped.
                                If .ist_Alt_Lage AndAlso Liste_eingetragene_Alt_Lagen.Contains(.Lagestatus) Then Continue For
                                ' The ID is reset so each Lage is inserted as a new record after
                                ' the old rows were deleted.
                                .ID = -1
                                .Speichern(ID, SQL_Datenbankzugriff, IDs_aktualisieren)
                                If .ist_Alt_Lage AndAlso .ID > 0 Then Liste_eingetragene_Alt_Lagen.Add(.Lagestatus)
                            End With
                        Next
                    Else
                        For i As Integer = 0 To Lagen.Count - 1
                            With Lagen(i)
                                .ID = -1
                                .Speichern(ID, SQL_Datenbankzugriff, IDs_aktualisieren)
                            End With
                        Next
                    End If
                End If

                If mit_Höhen Then
                    If PunktID_vor_Speichern > 0 Then SQL_Datenbankzugriff.deleteHöhen(ID)
                    If LST_HST_Doppelung_prüfen Then
                        Dim Liste_eingetragene_Alt_Höhen As New List(Of String)
                        For i As Integer = 0 To Höhen.Count - 1
                            With Höhen(i)
                                If .ist_Alt_Höhe AndAlso Liste_eingetragene_Alt_Höhen.Contains(.Höhenstatus) Then Continue For
                                .ID = -1
                                .Speichern(ID, SQL_Datenbankzugriff, IDs_aktualisieren)
                                If .ist_Alt_Höhe AndAlso .ID > 0 Then Liste_eingetragene_Alt_Höhen.Add(.Höhenstatus)
                            End With
                        Next
                    Else
                        For i As Integer = 0 To Höhen.Count - 1
                            With Höhen(i)
                                .ID = -1
                                .Speichern(ID, SQL_Datenbankzugriff, IDs_aktualisieren)
                            End With
                        Next
                    End If
                End If
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Punkt konnte nicht gespeichert werden!" & Environment.NewLine & "ID <= 0")
                ' The ID from before the call is restored here in every case, while the catch
                ' block below restores it only when this call owns the transaction.
                ID = PunktID_vor_Speichern
                If im_Aufruf_Transaction_begonnen Then
                    SQL_Datenbankzugriff.Transaction_Rollback()
                End If
                Return False
            End If

        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Punkt konnte nicht gespeichert werden!" & Environment.NewLine & "Fehler: " & ex.Message)
            If im_Aufruf_Transaction_begonnen Then
                SQL_Datenbankzugriff.Transaction_Rollback()
                ID = PunktID_vor_Speichern
            End If
            Return False
        End Try
        ' Reached only when no exception occurred and setPunkt returned an ID above 0.
        If im_Aufruf_Transaction_begonnen Then
            SQL_Datenbankzugriff.Transaction_Commit()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Always uses the global database accessor, unlike Speichern, which accepts one as a
    ''' parameter.
    ''' </summary>
    Function Löschen() As Boolean
        Try
            Globale_Objekte.SQL_Datenbankzugriff.deletePunkt(ID)
        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Punkt konnte nicht gelöscht werden!" & Environment.NewLine & "Fehler: " & ex.Message)
            Return False
        End Try
        Return True
    End Function
End Class
