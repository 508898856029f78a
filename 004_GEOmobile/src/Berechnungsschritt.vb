' Keeps one calculation step as a type code, two database IDs and a bag of text values stored
' under short codes. Callers write and read values through setze_Wert and the hole_Wert family,
' and each enum member is first mapped to its code by String_zu_Eigenschaft. ToString packs the
' bag into one "key=value|-|key=value" text with apostrophes masked, and init_aus_String unpacks
' such a text and merges it into the bag. Speichern and Löschen pass the step to the SQL access
' object, either one handed in or the global one. Beschriftung_aus_Datenbank is a separate plain
' record of label text, kind, two coordinate pairs and an angle.
Imports System.Xml.Serialization
Imports NorbeTia.Basis


Public NotInheritable Class Berechnungsschritt

  ''' <summary>
  ''' Each "_Ausgangswerte" member equals its partner's value times ten, for example Bogenschnitt 14
  ''' and Bogenschnitt_Ausgangswerte 140, or Ziele_erfassen 103 and 1030.
  ''' </summary>
  Public Enum Typdefinitionen_BS
    orthogonale_Ausgangswerte = 60
    orthogonale_Kleinpunktberechnung = 6
    orthogonale_Absteckung = 7
    polare_Absteckung = 8
    Flächenberechnung = 9

    Geraden_Parallelenschnitt_Ausgangswerte = 120
    Geraden_Parallelenschnitt = 12
    Kreis_Geradenschnitt_Ausgangswerte = 130
    Kreis_Geradenschnitt = 13
    Bogenschnitt_Ausgangswerte = 140
    Bogenschnitt = 14

    Kreisbogenberechnung_Ausgangswerte = 150
    Kreisbogenberechnung = 15

    Transformation_Ausgangswerte = 170
    Transformation = 17

    Richtungswinkel_und_Entfernung = 19

    Ziele_erfassen_Ausgangswerte = 1030
    Ziele_erfassen = 103
    GPS_erfassen_Ausgangswerte = 1040
    GPS_erfassen = 104

    Linienaustausch = 105
    Fotoaustausch = 106
  End Enum

#Region "Berechnungsschrittdefinitionen"
  ''' <summary>
  ''' Members without an explicit value count on from the previous one, so Restklaffen_verteilen is
  ''' 45, Strecke2 is 52 and GPS_Sollhöhe is 64. Inside this class the bag is keyed by the text code
  ''' from String_zu_Eigenschaft, never by these numbers.
  ''' </summary>
  Enum mögliche_Eigenschaften
    PNR1
    PNR2
    PNR3
    PNR4
    Beobachter
    Bemerkung
    mit_Höhenberechnung_Flag
    Instrumentenhöhe
    Standpunkthöhe
    automatische_Orientierung

    ABM_Abmarkungsart
    DES_Description
    GST_Genauigkeit
    KST_Koordinatenstatus
    SY_Symbolcode
    OA_Objektart
    LST_Lagestatus
    HST_Höhenstatus
    Reflektorhöhe
    Strecke
    Richtung
    Zenit
    Mittelungsabfrage_Ergebnis

    X_Koordinate
    Y_Koordinate
    Z_Koordinate

    Anzahl_Bogenpunkte
    Bogenlänge

    Radius1
    Radius2

    Raute1
    Raute2
    AMass
    AMass_seitlich
    EMass
    EMass_seitlich

    Linie
    Seitlich

    Parallelpunkt1_PNR
    Parallelpunkt2_PNR

    freie_Stationierung_Flag

    Punktcode_Index

    Transformation_PNR_Ursprung_Liste
    Transformation_PNR_Ziel_Liste
    Transformation_PNR_aktiv_Liste
    Transformation_Restklaffen_verteilen
    ''' <summary>
    ''' The explicit values give the order 45, 47, 46, 48 here, so none of these members share a
    ''' number.
    ''' </summary>
    Transformation_Maßstab = 47

    Einzelpunkt_oder_Punktgruppe = 46
    Fortgesetzte_Messung = 48

    LST_Lagestatus_Ziel = 51

    Strecke2
    Richtung2
    Zenit2

    GPS_Antennenhöhe
    GPS_Anzahl_der_Epochen
    GPS_Datum
    GPS_DOP
    GPS_Genauigkeit_Höhe
    GPS_Genauigkeit_Lage
    GPS_SV
    GPS_VRS
    GPS_Messdaten
    GPS_Sollhöhe
    Achsabsteckung_PNR1 = 66
    Achsabsteckung_PNR2
    Achsabsteckung_Soll_Y
    Achsabsteckung_Soll_X

    GPS_Höhenoffset_anbringen
    GPS_X_Koordinate
    GPS_Y_Koordinate
    GPS_Z_Koordinate
    GPS_PDOP
    GPS_HDOP
    GPS_KQ_2D
    GPS_KQ_3D
    GPS_SerienNr_Antenne
    GPS_Antennentyp

    LinExzArt

    Punktcodes_Version
    PNR1_istAltpunkt
    PNR2_istAltpunkt
    PNR3_istAltpunkt
    PNR4_istAltpunkt
    Parallelpunkt1_PNR_ist_Altpunkt
    Parallelpunkt2_PNR_ist_Altpunkt
    Achsabsteckung_PNR1_ist_Altpunkt
    Achsabsteckung_PNR2_ist_Altpunkt
    Transformation_PNR_Ursprung_ist_Altpunkt_Liste
    Transformation_PNR_Ziel_ist_Altpunkt_Liste

    GPS_Geoidundulation

    Achsabsteckung_Soll_Z


    Prismenkonstante
    PPM
    Prismenkonstante_PPM_angebracht
    Prismenbezeichnung
    Datum
    Bemerkung_intern
    Foto_Dateiname

    Linienerfassungen
    Topographie

    Undulationstabelle

    GPS_Höhenoffset

    GPS_VDOP
    Schrägmessung

    Instrument

  End Enum

  ''' <summary>
  ''' Members count up from 0, so Neubestimmung is 0 and GNSS_Kontrolle is 9.
  ''' </summary>
  Public Enum mögliche_Punktcodes
    Neubestimmung
    Absteckung
    Ignorieren
    Anschluss_YXZ    'Neupunkte
    Anschluss_YX
    Anschluss_Z

    Kanalprisma   'Linienausgangspunkte
    Kontrollpunkt

    Abmarkungskontrolle
    GNSS_Kontrolle
  End Enum

  ''' <summary>
  ''' Keys must stay stable, because ToString writes them into the stored text and init_aus_String
  ''' reads them back unchanged. A key containing "=" would be split at its first "=" on reading.
  ''' </summary>
  Public Shared Function String_zu_Eigenschaft(ByVal Eigenschaft As mögliche_Eigenschaften) As String
    Select Case Eigenschaft
      Case mögliche_Eigenschaften.ABM_Abmarkungsart
        Return "ABM"
      Case mögliche_Eigenschaften.Achsabsteckung_PNR1
        Return "AA_P1"
      Case mögliche_Eigenschaften.Achsabsteckung_PNR1_ist_Altpunkt
        Return "AA_P1_IST_ALT"
      Case mögliche_Eigenschaften.Achsabsteckung_PNR2
        Return "AA_P2"
      Case mögliche_Eigenschaften.Achsabsteckung_PNR2_ist_Altpunkt
        Return "AA_P2_IST_ALT"
      Case mögliche_Eigenschaften.Achsabsteckung_Soll_X
        Return "AA_SX"
      Case mögliche_Eigenschaften.Achsabsteckung_Soll_Y
        Return "AA_SY"
      Case mögliche_Eigenschaften.Achsabsteckung_Soll_Z
        Return "AA_SZ"
      Case mögliche_Eigenschaften.Prismenkonstante_PPM_angebracht
        Return "S_ADD_PPM"


      Case mögliche_Eigenschaften.AMass
        Return "AM"
      Case mögliche_Eigenschaften.AMass_seitlich
        Return "AMS"
      Case mögliche_Eigenschaften.Anzahl_Bogenpunkte
        Return "BP"
      Case mögliche_Eigenschaften.automatische_Orientierung
        Return "ORI"
      Case mögliche_Eigenschaften.Bemerkung
        Return "BEM"
      Case mögliche_Eigenschaften.Bemerkung_intern
        Return "BEM_INT"
      Case mögliche_Eigenschaften.Beobachter
        Return "BEO"
      Case mögliche_Eigenschaften.Bogenlänge
        Return "BL"

      Case mögliche_Eigenschaften.Datum
        Return "DAT"
      Case mögliche_Eigenschaften.DES_Description
        Return "DES"
      Case mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe
        Return "PUNKTGRUPPE"
      Case mögliche_Eigenschaften.EMass
        Return "EM"
      Case mögliche_Eigenschaften.EMass_seitlich
        Return "EMS"

      Case mögliche_Eigenschaften.Fortgesetzte_Messung
        Return "FORT"
      Case mögliche_Eigenschaften.Foto_Dateiname
        Return "FOTO"
      Case mögliche_Eigenschaften.freie_Stationierung_Flag
        Return "FST"

      Case mögliche_Eigenschaften.GPS_Antennenhöhe
        Return "GPS_AH"
      Case mögliche_Eigenschaften.GPS_Antennentyp
        Return "GPS_ANTENNE"
      Case mögliche_Eigenschaften.GPS_Anzahl_der_Epochen
        Return "GPS_ANZEP"
      Case mögliche_Eigenschaften.GPS_Datum
        Return "GPS_DAT"
      Case mögliche_Eigenschaften.GPS_DOP
        Return "GPS_DOP"
      Case mögliche_Eigenschaften.GPS_Genauigkeit_Höhe
        Return "GPS_HGENAU"
      Case mögliche_Eigenschaften.GPS_Genauigkeit_Lage
        Return "GPS_LGENAU"
      Case mögliche_Eigenschaften.GPS_Geoidundulation
        Return "GPS_GEOID"
      Case mögliche_Eigenschaften.GPS_HDOP
        Return "GPS_HDOP"
      Case mögliche_Eigenschaften.GPS_Höhenoffset
        Return "GPS_HOEHENOFFSET"
      Case mögliche_Eigenschaften.GPS_Höhenoffset_anbringen
        Return "GPS_HOFF"
      Case mögliche_Eigenschaften.GPS_KQ_2D
        Return "GPS_KQ2D"
      Case mögliche_Eigenschaften.GPS_KQ_3D
        Return "GPS_KQ3D"
      Case mögliche_Eigenschaften.GPS_Messdaten
        Return "GPS_MD"
      Case mögliche_Eigenschaften.GPS_PDOP
        Return "GPS_PDOP"
      Case mögliche_Eigenschaften.GPS_SerienNr_Antenne
        Return "GPS_SERIENNR"
      Case mögliche_Eigenschaften.GPS_Sollhöhe
        Return "GPS_Z_SOLL"
      Case mögliche_Eigenschaften.GPS_SV
        Return "GPS_SV"
      Case mögliche_Eigenschaften.GPS_VDOP
        Return "GPS_VDOP"
      Case mögliche_Eigenschaften.GPS_VRS
        Return "GPS_VRS"
      Case mögliche_Eigenschaften.GPS_X_Koordinate
        Return "GPS_X"
      Case mögliche_Eigenschaften.GPS_Y_Koordinate
        Return "GPS_Y"
      Case mögliche_Eigenschaften.GPS_Z_Koordinate
        Return "GPS_Z"

      Case mögliche_Eigenschaften.GST_Genauigkeit
        Return "GST"

      Case mögliche_Eigenschaften.HST_Höhenstatus
        Return "HST"

      Case mögliche_Eigenschaften.Instrument
        Return "INSTR"
      Case mögliche_Eigenschaften.Instrumentenhöhe
        Return "IH"

      Case mögliche_Eigenschaften.KST_Koordinatenstatus
        Return "KST"

      Case mögliche_Eigenschaften.LinExzArt
        Return "LINEXZART"
      Case mögliche_Eigenschaften.Linie
        Return "LIN"
      Case mögliche_Eigenschaften.Linienerfassungen
        Return "LINERF"
      Case mögliche_Eigenschaften.LST_Lagestatus
        Return "LST"
      Case mögliche_Eigenschaften.LST_Lagestatus_Ziel
        Return "LST_ZIEL"

      Case mögliche_Eigenschaften.mit_Höhenberechnung_Flag
        Return "MH"
      Case mögliche_Eigenschaften.Mittelungsabfrage_Ergebnis
        Return "MITTL"

      Case mögliche_Eigenschaften.OA_Objektart
        Return "OA"

      Case mögliche_Eigenschaften.Parallelpunkt1_PNR
        Return "PP1"
      Case mögliche_Eigenschaften.Parallelpunkt1_PNR_ist_Altpunkt
        Return "PP1_IST_ALT"
      Case mögliche_Eigenschaften.Parallelpunkt2_PNR
        Return "PP2"
      Case mögliche_Eigenschaften.Parallelpunkt2_PNR_ist_Altpunkt
        Return "PP2_IST_ALT"

      Case mögliche_Eigenschaften.PNR1
        Return "P1"
      Case mögliche_Eigenschaften.PNR1_istAltpunkt
        Return "P1_IST_ALT"

      Case mögliche_Eigenschaften.PNR2
        Return "P2"
      Case mögliche_Eigenschaften.PNR2_istAltpunkt
        Return "P2_IST_ALT"

      Case mögliche_Eigenschaften.PNR3
        Return "P3"
      Case mögliche_Eigenschaften.PNR3_istAltpunkt
        Return "P3_IST_ALT"

      Case mögliche_Eigenschaften.PNR4
        Return "P4"
      Case mögliche_Eigenschaften.PNR4_istAltpunkt
        Return "P4_IST_ALT"

      Case mögliche_Eigenschaften.Punktcode_Index
        Return "PCODE"
      Case mögliche_Eigenschaften.Punktcodes_Version
        Return "PCODE_VE"

      Case mögliche_Eigenschaften.Prismenbezeichnung
        Return "PRIBEZ"
      Case mögliche_Eigenschaften.Prismenkonstante
        Return "PRIKON"
      Case mögliche_Eigenschaften.PPM
        Return "PPM"

      Case mögliche_Eigenschaften.Radius1
        Return "R1"
      Case mögliche_Eigenschaften.Radius2
        Return "R2"
      Case mögliche_Eigenschaften.Raute1
        Return "#1"
      Case mögliche_Eigenschaften.Raute2
        Return "#2"

      Case mögliche_Eigenschaften.Reflektorhöhe
        Return "RH"

      Case mögliche_Eigenschaften.Richtung
        Return "R"
      Case mögliche_Eigenschaften.Richtung2
        Return "R_2"

      Case mögliche_Eigenschaften.Schrägmessung
        Return "SCHRAEG"
      Case mögliche_Eigenschaften.Seitlich
        Return "SEIT"
      Case mögliche_Eigenschaften.Standpunkthöhe
        Return "SPH"
      Case mögliche_Eigenschaften.Strecke
        Return "S"
      Case mögliche_Eigenschaften.Strecke2
        Return "S_2"
      Case mögliche_Eigenschaften.SY_Symbolcode
        Return "SY"

      Case mögliche_Eigenschaften.Topographie
        Return "TOPO"
      Case mögliche_Eigenschaften.Transformation_Maßstab
        Return "MASS"
      Case mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste
        Return "P_LST_UR"
      Case mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste
        Return "P_LST_ZIEL"
      Case mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste
        Return "P_LST_AKTIV"
      Case mögliche_Eigenschaften.Transformation_PNR_Ursprung_ist_Altpunkt_Liste
        Return "P_LST_UR_IST_ALT"
      Case mögliche_Eigenschaften.Transformation_PNR_Ziel_ist_Altpunkt_Liste
        Return "P_LST_ZIEL_IST_ALT"
      Case mögliche_Eigenschaften.Transformation_Restklaffen_verteilen
        Return "RESTKLAFFEN"

      Case mögliche_Eigenschaften.Undulationstabelle
        Return "UNDULATIONSTABELLE"

      Case mögliche_Eigenschaften.X_Koordinate
        Return "X"

      Case mögliche_Eigenschaften.Y_Koordinate
        Return "Y"

      Case mögliche_Eigenschaften.Z_Koordinate
        Return "Z"

      Case mögliche_Eigenschaften.Zenit
        Return "ZE"
      Case mögliche_Eigenschaften.Zenit2
        Return "ZE_2"
      ' An unmapped member yields an empty key. init_aus_String drops any pair whose "=" sits at
      ' index 0, so a value stored under the empty key does not come back after a round trip.
      Case Else
        Return String.Empty
    End Select
  End Function


#End Region
  ''' <summary>
  ''' Used as the out target of TryGetValue by hole_Wert and hole_Wert_Date, so it keeps the last
  ''' value found between calls.
  ''' </summary>
  Private _ret As String = String.Empty
  ''' <summary>
  ''' A missing key and a key stored with an empty value both give String.Empty, so callers cannot
  ''' tell "never set" from "set to nothing".
  ''' </summary>
  Public Function hole_Wert(ByVal Eigenschaft As mögliche_Eigenschaften) As String
    If _Werte.TryGetValue(Berechnungsschritt.String_zu_Eigenschaft(Eigenschaft), _ret) Then
      Return _ret
    Else
      'Eigenschaft wurde noch nicht festgelegt
      Return String.Empty
    End If
  End Function

  ''' <summary>
  ''' The comparison ignores case: "1", "True" and "TRUE" give True, while "yes", "0", "" or a
  ''' missing key give False.
  ''' </summary>
  Public Function hole_Wert_Boolean(ByVal Eigenschaft As mögliche_Eigenschaften) As Boolean
    Select Case hole_Wert(Eigenschaft).ToLower
      Case "1", "true"
        Return True
      Case Else
        Return False
    End Select
  End Function
  ''' <summary>
  ''' Any text that cannot be read as a number, including a missing key, gives 0 rather than an
  ''' exception, so 0 is ambiguous for callers.
  ''' </summary>
  Public Function hole_Wert_Double(ByVal Eigenschaft As mögliche_Eigenschaften) As Double
    Dim Wert As String = hole_Wert(Eigenschaft)
    ' In Visual Basic a Nothing string equals "", so a stored Nothing also lands in this branch
    ' and gives 0.
    Select Case Wert
      Case ""     'nicht initialisiert
        Return 0
      Case Else
      ' The character check only screens out letters and similar characters. Strings made of
      ' allowed characters can still fail in CDbl; for example "--" passes the check, CDbl throws
      ' InvalidCastException, and the result is 0.
      If PrüfeNumeric(Wert) Then
          Try
            ' CDbl parses with the current culture. Swapping "." for "," makes "12.5" become
            ' "12,5", which reads as 12.5 where the comma is the decimal separator.
            Return CDbl(Wert.Replace("."c, ","c))
          Catch ex As InvalidCastException
            'Wert ist nicht numerisch
            Return 0
          End Try
        Else
          'Wert ist nicht numerisch
          Return 0
        End If
    End Select
  End Function

  ''' <summary>
  ''' This repeats the lookup of hole_Wert. Missing, empty and unparsable values all map to
  ''' DateTime.MinValue, and DateTime.Parse uses the current culture's date format.
  ''' </summary>
  Public Function hole_Wert_Date(ByVal Eigenschaft As mögliche_Eigenschaften) As DateTime
    If _Werte.TryGetValue(Berechnungsschritt.String_zu_Eigenschaft(Eigenschaft), _ret) Then
      If _ret <> String.Empty Then
        Try
          Return DateTime.Parse(_ret)
        Catch ex As Exception
          Return DateTime.MinValue
        End Try
      Else
        'ret ist unbekannt -> Wert wurde in Datenbank nicht angegeben
        Return DateTime.MinValue
      End If
    Else
      'Eigenschaft wurde noch nicht festgelegt
      Return DateTime.MinValue
    End If
  End Function


  ''' <summary>
  ''' Prüft ob ein String eine numerische Eingabe enthält
  ''' </summary>
  ''' <param name="str">Zu prüfender String</param>
  ''' <returns>True oder False</returns>
  ''' <remarks>Es wird eine Prüfung der einzelnen Zeichen an Stelle der Anwendung einer direkten Funktion gemacht</remarks>
  Private Shared Function PrüfeNumeric(ByVal str As String) As Boolean
    ' An empty string skips the loop and counts as numeric; hole_Wert_Double filters "" out before
    ' calling this.
    For i As Integer = 0 To str.Length - 1
      Select Case str(i)
        Case "-"c, "0"c To "9"c, ","c, "."c
          Continue For
        Case Else
          ' Minus, digits, comma and dot are accepted above without a call. Every other character
          ' is accepted only if IsNumeric reports it as numeric.
          If IsNumeric(str(i)) Then
            Continue For
          Else
            Return False
          End If
      End Select
    Next
    ' Only single characters are checked, not their order or count, so "1,2,3" or "-.-" also
    ' return True here.
    Return True
  End Function

  ''' <summary>
  ''' Overwrites any earlier value for the same key. Setting "" keeps the key in the bag, but
  ''' ToString leaves it out.
  ''' </summary>
  Public Sub setze_Wert(ByVal Eigenschaft As mögliche_Eigenschaften, ByVal Wert As String)
    _Werte(Berechnungsschritt.String_zu_Eigenschaft(Eigenschaft)) = Wert
  End Sub

  ''' <summary>
  ''' XmlIgnore keeps both database IDs out of XML output. Typ carries no such attribute, so
  ''' XmlSerializer can write it as a public field.
  ''' </summary>
  <XmlIgnore()> _
  Public ID As Integer = -1
  <XmlIgnore()> _
  Public gehört_zu_Berechnung_ID As Integer = -1
  ''' <summary>
  ''' -1 in ID marks a step that has not been saved; Speichern replaces it with the ID returned by
  ''' the database.
  ''' </summary>
  Public Typ As Typdefinitionen_BS = Typdefinitionen_BS.orthogonale_Kleinpunktberechnung

  <XmlIgnore()> _
  Public Const Trennzeichen As String = "|-|"

  ''' <summary>
  ''' XmlSerializer writes only public members, so this bag is not part of XML output. As text it
  ''' travels through ToString and init_aus_String.
  ''' </summary>
  Private _Werte As Dictionary(Of String, String) = New Dictionary(Of String, String)
  ''' <summary>
  ''' Überträgt die eingegebenen Werte in den Berechnungsschritt
  ''' </summary>
  ''' <remarks>Die alten Werte werden mit einem evt. gleichen Wert überschrieben oder bleiben unverändert</remarks>
  Public Sub init_aus_String(ByVal Einzel_Informationen As String)
    ' Existing keys are not cleared, so values absent from the text keep their old content. A
    ' value that itself contained "|-|" would be cut into separate pieces here.
    Dim Einzelwerte() As String = Split(Einzel_Informationen, Trennzeichen)
    Dim i, i_Position As Integer
    Dim Einzelwert As String

    ' Masked apostrophes are restored only when the marker occurs somewhere in the whole text.
    ' Unmasking also turns a literal "rep(hk)" typed into a value into an apostrophe.
    If Einzel_Informationen.Contains(Replace_Hochkomma) Then
      For i = 0 To Einzelwerte.Length - 1
        Einzelwert = Einzelwerte(i)
        i_Position = Einzelwert.IndexOf("=")
        ' Only pairs with a non-empty key and at least one character after the first "=" are
        ' taken. For example, "P1=100|-|BEM=x rep(hk)y|-|LST=" sets P1 to "100" and BEM to "x 'y",
        ' and leaves LST unchanged.
        If i_Position > 0 Then
          If i_Position < Einzelwert.Length - 1 Then
            ' Only the value part is unmasked; the key is used exactly as it appears before the
            ' "=".
            _Werte(Einzelwert.Substring(0, i_Position)) = Wert_Replace_Sonderzeichen(Einzelwert.Substring(i_Position + 1), True)
          End If
        End If
      Next
    Else
      For i = 0 To Einzelwerte.Length - 1
        Einzelwert = Einzelwerte(i)
        i_Position = Einzelwert.IndexOf("=")
        If i_Position > 0 Then
          If i_Position < Einzelwert.Length - 1 Then
            _Werte(Einzelwert.Substring(0, i_Position)) = Einzelwert.Substring(i_Position + 1)
          End If
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Übergibt die Informationen aus den Berechnungswerten in einen String
  ''' </summary>
  ''' <remarks>Der Eigenschaftennamen wird automatisch erzeugt. Durch das erzeuigen dieses Strings werden Leerfelder-Einträge
  ''' unterdrückt</remarks>
  Public Overrides Function ToString() As String
    ' Keys follow the dictionary's enumeration order, which init_aus_String does not depend on,
    ' since it matches pairs by key.
    Dim sb As New System.Text.StringBuilder
    For Each Key As String In _Werte.Keys
      Dim Wert As String = _Werte(Key)
      ' Empty values are dropped, so a value cleared with setze_Wert disappears from the stored
      ' text; a later init_aus_String into a fresh step then leaves that key absent.
      If Wert <> String.Empty Then
        sb.Append(If(sb.Length = 0, "", Trennzeichen) & Key & "=" & _Werte(Key))
      End If
    Next
    ' Masking runs over the whole joined text, but the codes and the "|-|" separator contain no
    ' apostrophes, so in effect only values change.
    Return Wert_Replace_Sonderzeichen(sb.ToString)
  End Function

  ''' <summary>
  ''' Marker that stands in for an apostrophe in the stored text; its presence also switches
  ''' init_aus_String into unmasking mode.
  ''' </summary>
  Const Replace_Hochkomma As String = "rep(hk)"


  ''' <summary>
  ''' Ersetzt in einem Textstring bestimmte Sonderzeichen mittels Tabelle
  ''' </summary>
  ''' <param name="Einlesen"> wenn Einlesen =true wird von Sonderzeichen->Klartextt umgewandelt, sonst umgekehrt</param>
  Private Shared Function Wert_Replace_Sonderzeichen(ByVal Wert As String, Optional ByVal Einlesen As Boolean = False) As String
    'Große Tabelle zur Ersetzung von Sonderzeichen, da sonst durch Locale Datum-Replace-Manipulationen stattfinden
    If Wert Is Nothing Then Return String.Empty

    '#Tabelle Nr. 1 Hochkomma
    If Einlesen Then
      ' Reading direction turns the marker back into an apostrophe; the other branch is used by
      ' ToString for writing.
      Return Wert.Replace(Replace_Hochkomma, "'")
    Else
      Return Wert.Replace("'", Replace_Hochkomma)
    End If
  End Function


  ''' <summary>
  ''' Returns True on success. An access object passed in marks the surrounding calculation as
  ''' already open and skips the point-number bookkeeping below.
  ''' </summary>
  Public Function Speichern(Optional ByVal SQL_Datenbankzugriff As SQL_Datenbankzugriff = Nothing) As Boolean
    Dim Berechnung_bereitsGeöffnetVorhanden As Boolean
    Try
      ' A step not attached to a calculation (the constructor's -1 or less) is not saved at all
      ' and reports False without a dialog.
      If gehört_zu_Berechnung_ID <= -1 Then Return False
      If SQL_Datenbankzugriff Is Nothing Then
        SQL_Datenbankzugriff = Globale_Objekte.SQL_Datenbankzugriff
      Else
        Berechnung_bereitsGeöffnetVorhanden = True
      End If

      ' The access object stores the step and returns its ID. Any later exception still yields
      ' False, even though the row may already be written.
      ID = SQL_Datenbankzugriff.setBerechnungsschritt(Me)

      ' This early return also skips the ID check below, so a returned ID of -1 is reported as
      ' success on this path.
      If Berechnung_bereitsGeöffnetVorhanden Then Return True     'Wenn die Berechnung bereits geöffnet ist, soll nicht beim Speichern von Werten versucht werden, die Berechnungswerte zu ändern
      Select Case Typ
        Case Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt, _
             Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt, _
             Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen, _
             Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt, _
             Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung, _
             Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung, _
             Berechnungsschritt.Typdefinitionen_BS.Transformation, _
             Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen

          ' "0" is the ordinal of Neubestimmung in mögliche_Punktcodes, so only new-point
          ' measurements of the listed types move the running number.
          If hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then     'Nur neubestimmende Messungen hochzählen und hier die Auto-Vergabe berücksichtigen!
            Dim Wert As String = hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
            ' PNR1 must hold a decimal number. An empty or non-numeric PNR1 makes
            ' Convert.ToDecimal throw, which is routed into the error dialog and returns False.
            Dim Nummer As Decimal = Convert.ToDecimal(Wert.Replace("."c, ","c))
            Dim ComboboxIndex As Integer = 0
            ' With separate number ranges switched on, the object type picks which slot of
            ' Parameter is compared; otherwise slot 0 is used.
            If INI_Wert_lesen(INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) Then
              Dim OA As String = hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
              ComboboxIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(OA)
            End If
            ' Keeps the highest number seen: with PNR1 "1205" and Parameter(0) "1200", the slot
            ' becomes "1205"; with "1190" it stays "1200". The slot's text is stored as PNR1 was
            ' written, with its original dot.
            If Nummer > Convert.ToDecimal(Parameter(ComboboxIndex).Replace("."c, ","c)) Then
              Parameter(ComboboxIndex) = Wert
            End If
          End If
      End Select

      ' Turns a failed insert into an exception so it takes the same dialog-and-False path as the
      ' other errors.
      If ID <= -1 Then
        Throw New IndexOutOfRangeException("ID < 0")
      End If
    Catch ex As Exception
      Fehlerdialog(ex, "Berechnungsschritt konnte nicht gespeichert werden!")
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' A step that was never saved (ID -1) deletes nothing and still returns True. Only a failing
  ''' delete call returns False.
  ''' </summary>
  Public Function Löschen(Optional ByVal SQL_Datenbankzugriff As SQL_Datenbankzugriff = Nothing) As Boolean
    Try
      ' The fallback to the global access object happens only when there is an ID to delete.
      If ID > -1 Then
        If SQL_Datenbankzugriff Is Nothing Then SQL_Datenbankzugriff = Globale_Objekte.SQL_Datenbankzugriff
        SQL_Datenbankzugriff.deleteBerechnungsschritt(ID)
      End If
    Catch ex As Exception
      Fehlerdialog(ex, "Berechnungsschritt konnte nicht gelöscht werden!")
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' ID stays -1 until Speichern succeeds, so Löschen on a freshly built step does nothing.
  ''' </summary>
  Public Sub New(ByVal Gehört_zu_Berechnung As Integer, _
                 ByVal Berechnungsschritt_Typ As Typdefinitionen_BS)
    gehört_zu_Berechnung_ID = Gehört_zu_Berechnung
    Typ = Berechnungsschritt_Typ
  End Sub
End Class

''' <summary>
''' Fields default to ID -1, empty strings and zero coordinates and angle until a caller fills them.
''' </summary>
Public NotInheritable Class Beschriftung_aus_Datenbank
  Public ID As Integer = -1
  Public Text As String = String.Empty
  Public Art As String = String.Empty
  Public Y As Double
  Public X As Double
  Public Winkel As Double
  Public Y_Ziel As Double
  Public X_Ziel As Double
End Class
