''' <summary>
''' Kinds of import file: GEO8 point file (.pkt, points and lines) or a complete project XML.
''' </summary>
Public Enum mögliche_Importdateitypen
    Pkt_Punkte_und_Linien
    XML_Projekt
End Enum

''' <summary>
''' One entry of the GEO8 project XML: either a point or a line, the other slot is Nothing.
''' </summary>
Public Class PL
    Public Punkt As Punkt
    Public Linie As Linie_aus_Datenbank

    Public Sub New()
    End Sub

    Public Sub New(ByVal Punkt As Punkt, ByVal Linie As Linie_aus_Datenbank)
        Me.Punkt = Punkt
        Me.Linie = Linie
    End Sub
End Class

''' <summary>
''' Complete project export: the point XML and every measurement stack XML as file bytes.
''' </summary>
Public Class Projekt_vollständig_XML
    Public Punktdaten_XML As Byte()
    Public Meßstapel As New List(Of Byte())
End Class

''' <summary>
''' One calculation of a measurement stack XML: its base data, its type number and its steps.
''' </summary>
Public Class XML_Berechnung
    Public Berechnung As Berechnung
    Public Berechnung_Typ_Kennzeichnung As Integer
    Public Berechnungsschritte As New List(Of XML_Berechnungsschritt)
End Class

''' <summary>
''' One calculation step: its type by name and by number, and its values as "key=value" entries.
''' </summary>
Public Class XML_Berechnungsschritt
    Public Typ_Bezeichnung As Berechnungsschritt.Typdefinitionen_BS
    Public Typ_Kennzeichnung As Integer
    Public Werte As New List(Of String)
End Class

''' <summary>
''' A step with the point number and date read from its values, for sorting GPS measurements.
''' </summary>
Public Class XML_Berechnungsschritt_für_Sortierung
    Public XML_Berechnungsschritt As XML_Berechnungsschritt
    Public PNR As Decimal
    Public Datum As Date
End Class

''' <summary>
''' Orders GPS measurements by point number, and measurements of one point by date.
''' </summary>
Public Class Sorter_GPS_Messungen
    Implements IComparer(Of XML_Berechnungsschritt_für_Sortierung)

    Public Function Compare(ByVal x As XML_Berechnungsschritt_für_Sortierung, ByVal y As XML_Berechnungsschritt_für_Sortierung) As Integer Implements IComparer(Of XML_Berechnungsschritt_für_Sortierung).Compare
        Dim Ergebnis As Integer = x.PNR.CompareTo(y.PNR)
        If Ergebnis = 0 Then Ergebnis = x.Datum.CompareTo(y.Datum)
        Return Ergebnis
    End Function
End Class

Partial Public NotInheritable Class Datenaustausch

    ''' <summary>
    ''' Order for the duplicate check of an import: by point number, then position status, then
    ''' height status, so equal records stand next to each other.
    ''' </summary>
    Private Shared Function Sortieren_nach_PNR_LST_HST(ByVal a As Import_Daten, ByVal b As Import_Daten) As Integer
        Dim Ergebnis As Integer = String.Compare(a.PNR, b.PNR, StringComparison.Ordinal)
        If Ergebnis = 0 Then Ergebnis = String.Compare(a.LST, b.LST, StringComparison.Ordinal)
        If Ergebnis = 0 Then Ergebnis = String.Compare(a.HST, b.HST, StringComparison.Ordinal)
        Return Ergebnis
    End Function

    Partial Public Class Geo8

        ''' <summary>
        ''' The lines of a project as one calculation of type Linienaustausch: one step per line
        ''' with its two point numbers, its line type and its radius.
        ''' </summary>
        Private Shared Function Linien_zu_XML_Berechnung(ByVal DB_Zugriff As SQL_Datenbankzugriff) As XML_Berechnung
            Dim Ergebnis As New XML_Berechnung
            Ergebnis.Berechnung = New Berechnung
            Ergebnis.Berechnung.Typ = Berechnung.Typdefinitionen.Linienaustausch
            Ergebnis.Berechnung_Typ_Kennzeichnung = Berechnung.Typdefinitionen.Linienaustausch
            For Each Linie As Linie_aus_Datenbank In DB_Zugriff.getLinien(Nothing, True)
                Dim Schritt As New XML_Berechnungsschritt
                Schritt.Typ_Bezeichnung = Berechnungsschritt.Typdefinitionen_BS.Linienaustausch
                Schritt.Typ_Kennzeichnung = Berechnungsschritt.Typdefinitionen_BS.Linienaustausch
                Schritt.Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.PNR1) & "=" & Linie.PNR1)
                Schritt.Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.PNR2) & "=" & Linie.PNR2)
                Schritt.Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Linie) & "=" & Linie.Art)
                Schritt.Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Radius1) & "=" & Linie.Radius.ToString(Globalization.CultureInfo.InvariantCulture))
                Ergebnis.Berechnungsschritte.Add(Schritt)
            Next
            Return Ergebnis
        End Function

    End Class

End Class

Partial Public NotInheritable Class Funktionen

    ''' <summary>Order of found points by distance, nearest first.</summary>
    Private Shared Function Sortierung_Strecke(ByVal a As PNR_Suchmessung_Daten, ByVal b As PNR_Suchmessung_Daten) As Integer
        Return a.Strecke.CompareTo(b.Strecke)
    End Function

End Class
