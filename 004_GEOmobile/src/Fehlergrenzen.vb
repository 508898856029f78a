''' <summary>
''' Looks up a tolerance value for a measurement check, chosen by a rule set
''' (mögliche_Fehlergrenzen) and a check code (mögliche_Formelkennungen). ermittle_Fehlergrenze uses
''' the rule set the caller passes. When the caller passes none, it matches the text in
''' Parameter.Lagestatus_aktuell.Fehlergrenze against the labels from Bezeichnung_zu_Fehlergrenze,
''' and uses NRW_96 if nothing matches. A nested Select then returns either a fixed constant or a
''' length-dependent value from Berechnung_Typ_2. The class keeps no state of its own and only reads
''' the current parameter. Because the display labels also serve as lookup keys, renaming one
''' changes which stored parameter text selects that rule set.
''' </summary>
Public NotInheritable Class Fehlergrenzen
	''' <summary>
	''' The numeric values are codes, not positions, and they are not contiguous.
	''' ermittle_Fehlergrenze only compares against these named members, so any other integer cast
	''' to this type falls through to the final 0.0.
	''' </summary>
	Enum mögliche_Formelkennungen
		Streckenvergleich = 10
		Mittelungsschranke = 16
		Streckenvergleich_Abriß = 27
		Querabweichung_Abriß = 28
		max_lineare_Restklaffenabweichung_M1 = 40
		max_lineare_Restklaffenabweichung_Mq = 42
	End Enum

	''' <summary>
	''' The parameter lookup walks these values as the integers 0 to member count minus 1, so they
	''' must stay contiguous from 0. Each member also needs a distinct, non-empty label in
	''' Bezeichnung_zu_Fehlergrenze to be selectable from the parameter text.
	''' </summary>
	Enum mögliche_Fehlergrenzen
		nicht_definiert = 0
		NorbeTia = 1
		Brandenburg = 2
		Hessen_AAA_1 = 3
		Hessen_GST_1200 = 4
		Hessen_GST_2000 = 5
		Hessen_GST_2100 = 6
		Hessen_GST_2200 = 7
		MV1996 = 8
		NRW_74 = 9
		NRW_96 = 10
		RPF_GST_2000 = 11
		RPF_GST_2100 = 12
		SH_AAA = 13
		Thueringen = 14
	End Enum

	''' <summary>
	''' Returns the display label for a rule set, which ermittle_Fehlergrenze also uses as the
	''' matching key. Returns String.Empty for nicht_definiert and for any value without a case, and
	''' the lookup skips those.
	''' </summary>
	Public Shared Function Bezeichnung_zu_Fehlergrenze(ByVal Fehlergrenze As GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen) As String
		Select Case Fehlergrenze
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NorbeTia
				Return "NorbeTia - Standardformel"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Brandenburg
				Return "Brandenburg"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_AAA_1
				Return "Hessen AAA 1"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_1200
				Return "Hessen GST 1200"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2000
				Return "Hessen GST 2000"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2100
				Return "Hessen GST 2100"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2200
				Return "Hessen GST 2200"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.MV1996
				Return "Meckl. Vorp. ab 1996"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NRW_74
				Return "NRW ab 1974"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96
				Return "NRW ab 1996"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.RPF_GST_2000
				Return "RPF GST 2000"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.RPF_GST_2100
				Return "RPF GST 2100"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.SH_AAA
				Return "SH ALKIS"
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Thueringen
				Return "Thüringen"
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Returns the tolerance for check code Formelkennung at length S under the given or resolved
	''' rule set. Codes that have no case in the chosen rule set return 0.0 from the end of the
	''' function.
	''' </summary>
	Public Shared Function ermittle_Fehlergrenze(ByVal S As Double, ByVal Formelkennung As GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen, Optional ByVal Fehlergrenze As GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen = GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert) As Double
		' The lookup runs only when the argument is omitted or nicht_definiert, and it reads the
		' parameter again on every such call. An explicit rule set skips the parameter entirely.
		' Before the search, the rule set is preset to NRW_96, which is what stays when no label
		' matches.
		If Fehlergrenze = mögliche_Fehlergrenzen.nicht_definiert Then
			'=================================================================================================================
			' Fehlergrenze aus den Parametern lesen und gegebenenfalls Standardformel benutzen, falls kein Eintrag erkannt wird
			'=================================================================================================================
			Fehlergrenze = mögliche_Fehlergrenzen.NRW_96
			' Trimming and lower-casing both sides makes the match ignore case and surrounding
			' spaces. For example, " nrw ab 1996 " selects NRW_96.
			Dim Bezeichnung_Fehlergrenze As String = Parameter.Lagestatus_aktuell.Fehlergrenze.Trim.ToLower

			' Yields 15 here, the members 0 through 14, which the loop below walks as plain
			' integers.
			Dim Anzahl_Fehlergrenzen As Integer = OpenNETCF.Enum2.GetValues(GetType(mögliche_Fehlergrenzen)).Length
			Dim Bezeichnung As String
			For i As Integer = 0 To Anzahl_Fehlergrenzen - 1
				Bezeichnung = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(CType(i, mögliche_Fehlergrenzen)).Trim.ToLower
				' Index 0 (nicht_definiert) has an empty label and is skipped. So an empty
				' parameter text never resolves to nicht_definiert and keeps the NRW_96 preset.
				If Not String.IsNullOrEmpty(Bezeichnung) Then
					If Bezeichnung = Bezeichnung_Fehlergrenze Then
						Fehlergrenze = CType(i, mögliche_Fehlergrenzen)
						' The first label that matches wins, so duplicate labels would make the
						' later rule set unreachable by name.
						Exit For
					End If
				End If
			Next
		End If

		'=====================================
		' Kenner (lese Fehlergrenze bei S = ?)
		'=====================================
		Select Case Fehlergrenze
			' The only length-dependent entry is code 27. For S = 100: 1.5 × (0.05 + 0.0003·100 +
			' 0.008·√100) = 1.5 × 0.16 = 0.24.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NorbeTia
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.002

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke '16
						Return 0.002

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Codes 10 and 16 return the same constants as NRW_96 (0.04 and 0.08). Code 27 differs
			' from NRW_96 by its factor of 1.5, and codes 28 and 42 differ by returning 0.025 and
			' 0.04.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Brandenburg
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.08

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.04
				End Select

			' This is the only rule set whose code 10 has a square-root term. For S = 100: 0.03 +
			' 0.00005·100 + 0.03·10 = 0.335.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_AAA_1
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.03, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'Mittelungsschranke(S>200,M=2)
						Return 0.02

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' The four Hessen GST sets share the same a and b per code and differ only in the
			' factor and the code 16 constant. For code 10 the factors are 0.5, 1.0, 1.0 and 1.5.
			' For example, S = 100 here gives 0.5 × (0.02 + 0.04) = 0.03.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_1200
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.02, 0.0004, 0.0, 0.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'Mittelungsschranke(S>200,M=2)
						Return 0.02

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 0.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 0.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.0

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' The factor is 1.0 for code 10 and for codes 27 and 28, so for code 10 the result is
			' simply 0.02 + 0.0004·S.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2000
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.02, 0.0004, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'Mittelungsschranke(S>200,M=2)
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.0

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Code 10 matches Hessen_GST_2000. Only the code 16 constant (0.06) and the factor 1.5
			' on codes 27 and 28 differ.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2100
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.02, 0.0004, 0.0, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'Mittelungsschranke(S>200,M=2)
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.0

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0

				End Select

			' For code 10 at S = 200: 1.5 × (0.02 + 0.0004·200) = 1.5 × 0.10 = 0.15. Codes 27 and
			' 28 use the factor 3.0.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Hessen_GST_2200
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.02, 0.0004, 0.0, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'Mittelungsschranke(S>200,M=2)
						Return 0.12

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 3.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 3.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.0

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0

				End Select

			' Every code except 27 returns a constant here, so S only affects code 27.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.MV1996
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.1

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.05

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Codes 10 and 27 use the same formula and differ only by the factors 1.0 and 1.5. At
			' S = 100 that gives 0.16 and 0.24.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NRW_74
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.05

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' These values also apply whenever the parameter text matches no label. Code 27 at S =
			' 100 gives 1.0 × 0.16 = 0.16.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.08

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.03

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' All codes return constants, so S has no effect under this rule set.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.RPF_GST_2000
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.05

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Also constant for every code. Only the magnitudes differ from RPF_GST_2000.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.RPF_GST_2100
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return 0.07

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return 0.04

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.06

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Code 28 uses the same parameters as Hessen_GST_2200. For S = 400: 3.0 × (0.03 +
			' 0.00005·400) = 3.0 × 0.05 = 0.15.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.SH_AAA
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.05

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return Berechnung_Typ_2(S, 0.03, 0.00005, 0.0, 3.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.0

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.0
				End Select

			' Together with Brandenburg, this is one of only two rule sets with a non-zero value
			' for code 42.
			Case GEO_mobile.Fehlergrenzen.mögliche_Fehlergrenzen.Thueringen
				Select Case Formelkennung
					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich '10
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.0)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke 'M>=2 = 16
						Return 0.03

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß '27
						Return Berechnung_Typ_2(S, 0.05, 0.0003, 0.008, 1.5)

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß '28
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_M1 '40
						Return 0.025

					Case GEO_mobile.Fehlergrenzen.mögliche_Formelkennungen.max_lineare_Restklaffenabweichung_Mq '42
						Return 0.025
				End Select


		End Select
		' Reached when the rule set or the check code has no matching case. A nicht_definiert
		' argument never gets here, because it is replaced at the start of the function.
		Return 0.0

	End Function

	''' <summary>
	''' Computes fz·(a + b·S + c·√S). For S = 0 this is fz·a. A negative S gives NaN even when c is
	''' 0, since 0 times NaN is NaN.
	''' </summary>
	Private Shared Function Berechnung_Typ_2(ByVal S As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal fz As Double) As Double
		Return fz * (a + b * S + c * Math.Sqrt(S))
	End Function


End Class
