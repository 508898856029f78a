' Linie describes one line in the point matrix. It holds up to four points by number and index, a
' line kind (simple line, arc, tangent intersection or AUTOGRAF shapes), an origin and drawing
' state. The constructor fills only the point numbers, labels and point code; the indices, kind
' and origin keep their defaults until the caller sets them.
Imports System.Collections.Generic
Imports GEO_mobile.Berechnung 'für Enumerationen

Namespace Punktmatrix

    ''' <summary>
    ''' Serializable lets the runtime formatters store instances, which requires every field type to
    ''' be serializable as well.
    ''' </summary>
    <System.Serializable()> _
    Public NotInheritable Class Linie


#Region "Enumerationen"

        Public Enum mögliche_Herkunft
            manuell_und_nicht_gespeichert = 0
            AUTOGRAF = 1
            Datenbank = 2
            Datenbank_manuell_angelegt = 3
            Berechnung = 4
        End Enum

        Public Enum mögliche_Linienarten
            einfache_Linie_P1_P2 = 0
            Bogen_BA_BM_BE = 1
            Tangentenschnitt_PA1PA2_PE1PE2 = 2

            AUTOGRAF_Rechteck = 3
            AUTOGRAF_Kreis = 4
            AUTOGRAF_Spline = 5
        End Enum

#End Region


#Region "Deklarationen"

        ''' <summary>
        ''' The constructor never sets the index fields, so they stay 0 until a caller assigns them.
        ''' </summary>
        Public Punkt_1_Index As Integer
        Public Punkt_1_Nummer As String = String.Empty
        Public Punkt_2_Index As Integer
        Public Punkt_2_Nummer As String = String.Empty
        Public Punkt_3_Index As Integer 'Beim Bogen Mittelpunkt, bei Tangentenschnitt PA2
        Public Punkt_3_Nummer As String = String.Empty
        Public Punkt_4_Index As Integer 'Beim Bogen Endpunkt, bei Tangentenschnitt PE1PE2
        Public Punkt_4_Nummer As String = String.Empty

        Public Beschriftung_Punkt_1 As String
        Public Beschriftung_Punkt_2 As String

        Public ist_temporäre_Linie_aus_Berechnung As Boolean
        ''' <summary>
        ''' A temporary line's calculation type starts as Typdefinitionen.Dateibeginn, and the flag
        ''' before it starts as False.
        ''' </summary>
        Public ist_temporäre_Linie_aus_Berechnung_Berechnungsart As Typdefinitionen = Typdefinitionen.Dateibeginn
        Public Berechnung_Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung

        Public Spline_Punktindizes As New List(Of Integer)

        Public Herkunft As mögliche_Herkunft = mögliche_Herkunft.manuell_und_nicht_gespeichert
        Public LinienArt As mögliche_Linienarten = mögliche_Linienarten.einfache_Linie_P1_P2
        Public Radius As Double
        Public Markiert As Boolean
        Public Update As Boolean = True
        Public Ebene As String = String.Empty
        Public Art As String = String.Empty
        Public Datenbank_ID As Integer

#End Region


#Region "Konstruktoren"

        ''' <summary>
        ''' Every parameter has a default, so New() yields a simple P1-P2 line with origin
        ''' manuell_und_nicht_gespeichert and no point numbers.
        ''' </summary>
        Public Sub New(Optional ByVal PNR1 As String = "", _
                  Optional ByVal PNR2 As String = "", _
                  Optional ByVal PNR_Mittelpunkt_bzw_AnfangspunktTangente2 As String = "", _
                  Optional ByVal PNR_EndpunktTangente2 As String = "", _
                  Optional ByVal PNR1_Beschriftung As String = "", _
                  Optional ByVal PNR2_Beschriftung As String = "", _
                  Optional ByVal Linie_aus_Berechnung_Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung)

            Me.Punkt_1_Nummer = PNR1
            Me.Punkt_2_Nummer = PNR2
            Me.Punkt_3_Nummer = PNR_Mittelpunkt_bzw_AnfangspunktTangente2
            Me.Punkt_4_Nummer = PNR_EndpunktTangente2
            Me.Beschriftung_Punkt_1 = PNR1_Beschriftung
            Me.Beschriftung_Punkt_2 = PNR2_Beschriftung
            Me.Berechnung_Punktcode = Linie_aus_Berechnung_Punktcode
        End Sub

#End Region

    End Class

End Namespace
