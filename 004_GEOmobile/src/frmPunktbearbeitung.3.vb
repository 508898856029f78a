' Holds the point list of the point editing form and the positions inside it. The form keeps a
' working list of points, built from either the global list or the filtered list, plus indices for
' the current point, its position entry (Lage) and its height entry (Höhe). Switching Filter_Modus
' rebuilds the list and tries to keep the same point selected. Setting Position_Punkt loads that
' point, takes its Lagen and Höhen into separate lists, resets both sub-positions and records the
' shown point number for the caller.
Imports Resco.Controls.CommonControls

Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

#Region "Variablendeklaration"

    ''' <summary>
    ''' Rebuilds Punkte from Punktliste, and a Nothing or empty argument gives an empty list. Unless
    ''' the search setting is "1" or the accuracy level setting is empty, every Lage whose
    ''' ALKIS_Genauigkeitsstufe equals that setting is removed, and points left with no Lage are
    ''' dropped.
    ''' </summary>
    Private Sub Initialisiere_Punktliste(ByVal Punktliste As List(Of Punkt))
        ' kopiert die übergebene Punkteliste in die Punkteliste des Formulars.
        Punkte = New List(Of Punkt)

        If Punktliste IsNot Nothing Then
            If Punktliste.Count > 0 Then

                For i = 0 To Punktliste.Count - 1
                    Punkte.Add(Punktliste.Item(i).Kopie)
                Next

            End If
        End If

        Dim suche_nach_Hilfspunkt As Boolean = False
        ' Only the exact value "1" counts as enabled, and then helper points stay in the list.
        suche_nach_Hilfspunkt = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_suchen) = "1"
        If suche_nach_Hilfspunkt = True Then
            Return
        End If

        Dim linienHilfspunkteGST As String
        linienHilfspunkteGST = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_GST)
        If linienHilfspunkteGST = String.Empty Then
            Return
        End If
        'now can loop through all points and remove Lagen with the ALKIS Genauigkeitsstufe of the Hilfspunkte
        If Punkte.Count > 0 Then
            ' Runs backwards so that RemoveAt never shifts an index still to be visited. With 3
            ' points, removing index 2 leaves indices 0 and 1 unchanged for the next steps.
            For i = Punkte.Count - 1 To 0 Step -1
                If Punkte.Item(i).Lagen.Count > 0 Then
                    For ii = Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                        If Punkte.Item(i).Lagen.Item(ii).ALKIS_Genauigkeitsstufe = linienHilfspunkteGST Then
                            'hier löschen und kontinuieren
                            Punkte.Item(i).Lagen.RemoveAt(ii)
                        End If
                    Next
                End If
                ' A point that had no Lage before filtering is removed here as well.
                If Punkte.Item(i).Lagen.Count = 0 Then
                    Punkte.RemoveAt(i)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The setter remembers the current point's ID and the old/new flag of its first Lage, then
    ''' reloads and splits the list. It selects the matching point again, or the first one, and
    ''' redisplays it.
    ''' </summary>
    Private Property Filter_Modus() As Boolean
        Get
            Return _Filter_Modus
        End Get
        Set(ByVal value As Boolean)
            _Filter_Modus = value
            HeaderPunkteVerwalten1.Label = "Punkte verwalten"
            If value Then HeaderPunkteVerwalten1.Label &= " [Filter aktiv]"
            Dim FoundIt As Boolean
            Dim current_Punkt_ID As Integer
            Dim current_Punkt_ist_Altpunkt As Boolean
            If Punkte.Count > 0 Then
                current_Punkt_ID = Punkte(Position_Punkt).ID
                current_Punkt_ist_Altpunkt = Punkte(Position_Punkt).Lagen(0).ist_Alt_Lage
            End If
            If value Then
                'nun gefilterte Punkte einlesen
                Initialisiere_Punktliste(Globale_Objekte.Filter_Punkte)
            Else
                Initialisiere_Punktliste(Globale_Objekte.Punkte)
            End If
            Punkte_in_ALT_und_NEU_auftrennen(Punkte)

            ' An ID match selects the point, but the loop only stops when the old/new flag matches
            ' too. With IDs [5 new, 5 old] and an old point before the switch, i=0 is selected,
            ' the flags differ, and then i=1 is selected and the loop exits.
            For i = 0 To Punkte.Count - 1
                If Punkte(i).ID = current_Punkt_ID Then
                    Position_Punkt = i
                    FoundIt = True
                    If Punkte(i).Lagen(0).ist_Alt_Lage = current_Punkt_ist_Altpunkt Then
                        'alles paletti ... gefunden!
                        Exit For
                    End If
                End If
            Next
            ' Falls back to the first point when the ID is no longer in the list. On an empty list
            ' the Position_Punkt setter ignores the 0.
            If FoundIt = False Then
                Position_Punkt = 0
            End If
            Punkt_anzeigen(False)
            DetailView1.CurrentPage = DetailView1.Pages(0)
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing. When nothing is set it returns a new Punkt on each call, so changes
    ''' made to that instance are not kept.
    ''' </summary>
    Private Property Punkt_aktuell() As Punkt
        Get
            If _Punkt_aktuell IsNot Nothing Then
                Return _Punkt_aktuell
            Else
                Return New Punkt
            End If
        End Get
        Set(ByVal value As Punkt)
            _Punkt_aktuell = value
        End Set
    End Property

    ''' <summary>
    ''' Values outside 0 to Count-1 are ignored without notice, and the previous selection stays.
    ''' </summary>
    Private Property Position_Punkt() As Integer
        Get
            Return _Position_Punkt
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Exit Property
            If value > Punkte.Count - 1 Then Exit Property
            _Position_Punkt = value
            Punkt_aktuell = Punkte.Item(value)
            ' Builds new list objects, so removing or adding entries in these lists does not
            ' change the point's own collections.
            _Lagen_aktueller_Punkt = New List(Of Lage)
            _Lagen_aktueller_Punkt.AddRange(Punkt_aktuell.Lagen)
            _Höhen_aktueller_Punkt = New List(Of Höhe)
            _Höhen_aktueller_Punkt.AddRange(Punkt_aktuell.Höhen)
            ' If the point has no Lage, the Position_Lagen setter ignores the 0 and Lage_aktuell
            ' keeps its previous value.
            Position_Lagen = 0
            Position_Höhen = 0

            _zuletzt_angezeigte_PNR = Punkt_aktuell.Punktnummer
            ' Without any Lage the flag is False; this flag is what the caller reads to tell old from new.
            _zuletzt_angezeigte_PNR_ist_Altpunkt = Punkt_aktuell.Lagen.Count > 0 AndAlso Punkt_aktuell.Lagen(0).ist_Alt_Lage
        End Set

    End Property

    Private Property Position_Lagen() As Integer
        Get
            Return _Position_Lagen
        End Get
        Set(ByVal value As Integer)
            If Punkt_aktuell Is Nothing Then Exit Property
            If value < 0 Then Exit Property
            If value > _Lagen_aktueller_Punkt.Count - 1 Then Exit Property
            _Position_Lagen = value
            Lage_aktuell = _Lagen_aktueller_Punkt.Item(value)
        End Set
    End Property

    Private Property Position_Höhen() As Integer
        Get
            Return _Position_Höhen
        End Get
        Set(ByVal value As Integer)
            If Punkt_aktuell Is Nothing Then Exit Property

            ' The value -1 with Höhe_aktuell Nothing marks "no height selected". It is used when
            ' the point has no heights or when a negative index is given. An index that is too
            ' large is ignored.
            If _Höhen_aktueller_Punkt.Count > 0 Then

                If value > _Höhen_aktueller_Punkt.Count - 1 Then Exit Property
                If value < 0 Then
                    _Position_Höhen = -1
                    Höhe_aktuell = Nothing
                    Exit Property

                Else
                    _Position_Höhen = value
                    Höhe_aktuell = _Höhen_aktueller_Punkt.Item(value)
                End If
            Else
                _Position_Höhen = -1
                Höhe_aktuell = Nothing
            End If
        End Set
    End Property

    ' eine public property für den Aufrufer, um Springe_zu_PNR bestimmen zu können
    Public Property Springe_zu_PNR() As String
        Get
            Return _Springe_zu_PNR
        End Get
        Set(ByVal value As String)
            _Springe_zu_PNR = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. The same point number can exist as an old and a new point, so this flag
    ''' goes with Springe_zu_PNR.
    ''' </summary>
    Public Property Springe_zu_PNR_ist_Altpunkt() As Boolean
        Get
            Return _Springe_zu_PNR_ist_Altpunkt
        End Get
        Set(ByVal value As Boolean)
            _Springe_zu_PNR_ist_Altpunkt = value
        End Set
    End Property

    ' und eine public property für den Aufrufer, um _zuletzt_angezeigte_PNR auszulesen
    Public ReadOnly Property zuletzt_angezeigte_PNR() As String
        Get
            Return _zuletzt_angezeigte_PNR
        End Get
    End Property

    Public ReadOnly Property zuletzt_angezeigte_PNR_ist_Altpunkt() As Boolean
        Get
            Return _zuletzt_angezeigte_PNR_ist_Altpunkt
        End Get
    End Property


    ''' <summary>
    ''' Read-only for callers, and returns the backing field as the form last set it.
    ''' </summary>
    Public ReadOnly Property Punkte_wurden_bearbeitet() As Boolean
        Get
            Return _Punkte_wurden_bearbeitet
        End Get
    End Property

#End Region


End Class
