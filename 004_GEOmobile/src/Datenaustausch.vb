Imports NorbeTia.Basis.Funktionen

Partial Public NotInheritable Class Datenaustausch

#Region " Deklarationen"

    Public Shared Überschreibmodus As Überschreibmodus_Typ = Überschreibmodus_Typ.alt_beibehalten  ' Wert wird in Form "Steckpunktfilter" bestimmt. Dieser Parameter wird bstimmt, ob in einem Arbeitsgebiet vorhandene Daten durch Importdaten überschrieben oder alte Daten beibehalten und vorhandene Importdaten übersprungen werden sollen.

#End Region 'Deklarationen

#Region " Funktionen"

    Public Shared Function Ermittle_größte_Anzahl_Y_Vorkommastellen_in_Importdaten(ByVal Importdaten As List(Of Import_Daten), _
                                                                                    Optional ByRef Längste_Y_Koordinate As Double = 0) As Integer
        ' ermittle größte Anzahl von Y-Vorkommastellen in den Importdaten zum Anpassen der Länge des Geländeausschnitts bei Sichtbare_Punkte_Filtern_in_Datendatei
        Dim Startindex As Integer = 0
        Dim Größte_Anzahl As Integer
        Dim aktuell_Y_Vorkommastellen As Integer
        For Takter As Integer = Startindex To Importdaten.Count - 1
            ' The digit count is the string length of Runden(Y, 0), so any sign or separator in
            ' that string is counted too.
            aktuell_Y_Vorkommastellen = Runden(Importdaten(Takter).Y, 0).ToString.Length
            ' Strictly greater, so among equally long values the first one is kept. An empty list
            ' returns 0 and leaves Längste_Y_Koordinate unchanged.
            If aktuell_Y_Vorkommastellen > Größte_Anzahl Then
                Größte_Anzahl = aktuell_Y_Vorkommastellen
                Längste_Y_Koordinate = Importdaten(Takter).Y
            End If
        Next Takter

        Return Größte_Anzahl
    End Function

    Private Shared Function Importdaten_unzulässige_Zeichen_filtern(ByVal Wert As String) As String
        ' Funktion entfernt nicht druckbare Zeichen.

        Return String_entferne_nicht_druckbare_Zeichen(Wert)

    End Function

    Private Shared Sub Initialisiere_von_bis_PNR(ByVal von_PNR As String, ByVal bis_PNR As String, _
                                           ByRef von_PNR_Rückgabe As Decimal, ByRef bis_PNR_Rückgabe As Decimal)
        ' Im Parameter von, bis_PNR wird ein String mit einer gültigen Punktnummer erwartet

        Dim PNR_von_dec As Decimal = Decimal.MinValue
        ' A blank bound keeps these extremes, leaving the range open on that side.
        Dim PNR_bis_dec As Decimal = Decimal.MaxValue
        If von_PNR Is Nothing Then von_PNR = ""
        If bis_PNR Is Nothing Then bis_PNR = ""
        von_PNR = von_PNR.Trim
        bis_PNR = bis_PNR.Trim

        If von_PNR <> "" Then
            ' Convert.ToDecimal reads the current culture, and dots become commas so both
            ' spellings parse alike. Non-numeric text throws FormatException.
            PNR_von_dec = Convert.ToDecimal(von_PNR.Replace(".", ","))
        End If

        If bis_PNR <> "" Then
            PNR_bis_dec = Convert.ToDecimal(bis_PNR.Replace(".", ","))
        End If

        ' Swapped bounds, e.g. from 200 to 100, still give the range 100 to 200.
        If PNR_von_dec > PNR_bis_dec Then
            Dim Temp As Decimal = PNR_bis_dec
            PNR_bis_dec = PNR_von_dec
            PNR_von_dec = Temp
        End If

        von_PNR_Rückgabe = PNR_von_dec
        bis_PNR_Rückgabe = PNR_bis_dec

    End Sub

#End Region 'Funktionen

End Class
