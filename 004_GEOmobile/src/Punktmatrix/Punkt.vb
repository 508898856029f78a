' Punkt is the point matrix's view of a stored point: display coordinates, attribute strings,
' selection flags and a link back to the underlying GEO_mobile.Punkt. The constructor obtains old
' and new positions from Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU. It prefers the new
' position when the matrix control shows new points, then copies coordinates and attributes from
' it. Setting either selection property also sets Update, and points sort by their decimal point
' number.
Namespace Punktmatrix

    Public NotInheritable Class Punkt

        Implements IComparable(Of Punkt)

#Region "Deklarationen"

        Public X As Double
        Public Y As Double

        Public X_Koordinate_LST As Double
        Public Y_Koordinate_LST As Double


        Public SY As String
        Public Update As Boolean = True
        Public Punktnummer As String
        Public Punktnummer_Decimal As Decimal
        Public PunktID As Integer

        Public GeoInt_Punkt As GEO_mobile.Punkt

        Public Markiert_readonly As Boolean
        Public Punktwahl_markiert_und_bestätigt_readonly As Boolean

        Public Lage_zu_aktuellen_LSTs_gefunden As Boolean

        Public LST As String 'aktuelles/vorrangiges Lagestatus
        Public GST As String
        Public DES As String
        Public ABM As String
        Public OA As String

        Public Umkreissuche_Entfernung_zum_gewählten_Punkt As Double

        Public GST_bzw_DES_Farbe As Drawing.Color

        Public hat_ALT_und_NEU_Lage As Boolean
        Public ist_ALT_Punkt As Boolean
        Public ist_NEU_Punkt As Boolean

#End Region


#Region "Eigenschaften"

        ''' <summary>
        ''' The value is read back through Markiert_readonly. Every set raises Update, even when the
        ''' value does not change.
        ''' </summary>
        Public WriteOnly Property Markiert() As Boolean
            Set(ByVal value As Boolean)
                Markiert_readonly = value
                Update = True
            End Set
        End Property

        Public WriteOnly Property Punktwahl_markiert_und_bestätigt() As Boolean
            Set(ByVal value As Boolean)
                Punktwahl_markiert_und_bestätigt_readonly = value
                Update = True
            End Set
        End Property

#End Region


#Region "Konstruktoren"

        Public Sub New(Optional ByVal Aus_Punkt As GEO_mobile.Punkt = Nothing, _
                       Optional ByVal Aus_Punkt_LST As String = "", _
                       Optional ByVal Aus_Punkt_HST As String = "", _
                       Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, _
                       Optional ByVal Farbe_anhand_DES As Boolean = False)

            ' Without a source point, every field keeps its default, including Update = True and a
            ' Nothing Punktnummer.
            If Aus_Punkt Is Nothing Then Exit Sub

            'Lagestatus und Höhenstatus ermitteln
            Dim Lage, Lage_ALT, Lage_NEU As GEO_mobile.Lage
            Dim Höhe_ALT, Höhe_NEU As GEO_mobile.Höhe
            Lage_NEU = Nothing
            Lage_ALT = Nothing
            Dim p = Aus_Punkt
            Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU(p, Lage_ALT, Höhe_ALT, Lage_NEU, Höhe_NEU, _
                                                               Aus_Punkt_LST, Aus_Punkt_HST, ggf_alternativ_LST_suchen, True, False)
            ' The new position wins only when it exists and Neupunkte_anzeigen is on. Otherwise
            ' the point is flagged as old even if Lage_ALT is Nothing, in which case nothing below
            ' is copied.
            If Not Lage_NEU Is Nothing AndAlso myfrmPunktmatrix.picGrafik.CtrlPunktmatrix1.Neupunkte_anzeigen Then
                Lage = Lage_NEU
                Me.ist_NEU_Punkt = True
            Else
                Me.ist_ALT_Punkt = True
                Lage = Lage_ALT
            End If

            Me.hat_ALT_und_NEU_Lage = Not Lage_ALT Is Nothing AndAlso Not Lage_NEU Is Nothing

            If Not Lage Is Nothing Then
                ' The axes are swapped: the matrix X takes the position's Y and vice versa, while
                ' the _LST fields keep the position's own axes. For example, Lage.X 5600000 and
                ' Lage.Y 4400000 give X 4400000 and Y 5600000.
                Me.Y = Lage.X
                Me.X = Lage.Y

                Me.X_Koordinate_LST = Lage.X
                Me.Y_Koordinate_LST = Lage.Y

                Me.GST = Lage.ALKIS_Genauigkeitsstufe
                Me.DES = Lage.ALKIS_Description

                ' The colour comes from GST by default, or from DES when Farbe_anhand_DES is set.
                ' An empty source value leaves the colour at its default.
                If Not Farbe_anhand_DES Then
                    If Not Me.GST = String.Empty Then Me.GST_bzw_DES_Farbe = Funktionen.Farbe_zu_GST(Me.GST)
                Else
                    If Not Me.DES = String.Empty Then Me.GST_bzw_DES_Farbe = Funktionen.Farbe_zu_DES(Me.DES)
                End If

                Me.Lage_zu_aktuellen_LSTs_gefunden = True
                Me.LST = Lage.Lagestatus

                If Not Aus_Punkt.Symbolcode Is Nothing Then
                    Me.SY = Aus_Punkt.Symbolcode.Trim
                    ' A symbol code of "0" is treated as no symbol.
                    If Me.SY = "0" Then Me.SY = String.Empty
                Else
                    Me.SY = String.Empty
                End If

                If Not Aus_Punkt.ALKIS_Abmarkung Is Nothing Then
                    Me.ABM = Aus_Punkt.ALKIS_Abmarkung.Trim
                Else
                    Me.ABM = String.Empty
                End If

                If Not Aus_Punkt.ALKIS_Objektart Is Nothing Then
                    Me.OA = Aus_Punkt.ALKIS_Objektart.Trim
                Else
                    Me.OA = String.Empty
                End If

                ' Number, ID and source link are copied only when a position was found, so a point
                ' without one keeps these fields at their defaults.
                Me.Punktnummer = Aus_Punkt.Punktnummer.Trim
                Me.Punktnummer_Decimal = Aus_Punkt.Punktnummer_Decimal
                Me.PunktID = Aus_Punkt.ID
                Me.GeoInt_Punkt = Aus_Punkt

                Update = True
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Ordering uses only Punktnummer_Decimal. Points whose numbers parse to the same value
        ''' compare as equal, and points without a position sort as 0.
        ''' </summary>
        Public Function CompareTo(ByVal other As Punkt) As Integer Implements System.IComparable(Of Punkt).CompareTo
            Return Me.Punktnummer_Decimal.CompareTo(other.Punktnummer_Decimal)
        End Function

    End Class


End Namespace
