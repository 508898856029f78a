Imports System.Math
Imports System.Windows.Forms
Imports NorbeTia.Basis

''' <summary>Globale Vereinbarungen zum einheitlichen Programmablauf. Die Vereinbarungen werden prozedural_statisch aktiv </summary>
''' <remarks> Jede Berechnung bezieht sich zwingend auf eine Globale Projektionsfläche und deren Koordinatensystem - im geodätisch_praktischen
''' Sinne wird dort immer mit Koordinaten (m) und im Globalen Koordinatensystem gearbeitet.
''' Die Änderung des Projektionsfläche bedingt auch die Neuberechnung der Rechenparameter
''' </remarks>
Public NotInheritable Class Rechenparameter
	Public Enum Abbildungen As Byte
		GaußKrüger
		UTM
		lokal
	End Enum

	''' <summary>
	''' Checked against 6370–6390, so this value is in kilometres.
	''' </summary>
	Public Shared Erdradius As Double
	Public Shared UTM As Boolean
	Public Shared MRW As Double
	Public Shared KooStreckenMRW As Boolean
	Public Shared KooStreckenMGH As Boolean
	Public Shared FlächenUeberMRW As Boolean
	Public Shared FlächenUeberMGH As Boolean
	Public Shared HöhenRechnen As Boolean
	Public Shared MGH As Double
	Public Shared Land As String


	Public Shared Abbildung As Abbildungen
	Public Shared QStr As Double = 1.0
	Public Shared Qflaeche As Double = 1.0
	Public Shared NKStellenZ As Integer = 3
	Public Shared NKStreckeA As Integer = 3
	Public Shared NKStellenKooFlächen As Integer = 3
	Public Shared YVerteilung As Boolean = True

	Public Shared Sub MFaktorenBerechnen(Optional ByVal Silent As Boolean = False)
		Dim R As Double		 'Hilfsgrössen y = Rechtswerte, x = Hochwerte
		Dim b As Double		 'Hilfsgrössen b = 500 - MRW
		Dim GHVorhanden As Double
		Dim obergrenze As Integer
		Dim untergrenze As Integer
		Dim Meldung As String
		Dim aflaeche As Double
		Dim RMgh As Double		  'Hilfsgrössen y = Rechtswerte, x = Hochwerte
		Dim BerErdradius As Boolean = True

		' With Erdradius 0 the factors keep their previous values, which are 1.0 on first use.
		If Erdradius = 0 Then Exit Sub

		' ************************************************************
		' Plausibilitätsprüfungen
		' ************************************************************
		If Erdradius <> 0 Then
			' A value outside the range is overwritten, not just reported, with 6382 for UTM and
			' 6381 otherwise.
			If Erdradius < 6370 OrElse Erdradius > 6390 Then BerErdradius = False
		End If

		If BerErdradius = False Then
			If Silent = False Then
				Meldung = "Erdradius " & Erdradius.ToString & " nicht plausibel!" & System.Environment.NewLine & System.Environment.NewLine & "Bitte Einstellung in den Eigenschaften des Lagesystems prüfen."
				Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Meldung, _
																	MessageBoxButtons.OK, _
																	MessageBoxDefaultButton.Button1, _
																	MessageBoxIcon.Warning, _
																	MessageBoxDefaultButton.Button3)
			End If
			If Abbildung = Abbildungen.UTM Then
				Erdradius = 6382
			Else
				Erdradius = 6381
			End If
		End If
		' For "TH" with UTM, area reduction always uses MGH, whatever the stored setting.
		If Land = "TH" Then
			If Abbildung = Abbildungen.UTM Then

				' Ausgabe von Fehlermeldung in Abhängigkeit von der Wichtigkeit
				If FlächenUeberMGH = False Then FlächenUeberMGH = True
				' unabhängig von evtl. eingegebenem MRW soll bei UTM die Flächenverzerrung über die MGH berechnet werden: s. AG VermWes
				If MGH = 0 Then
					If Silent = False Then
						Meldung = "Bitte die mittlere Geländehöhe in den Lagesystemeigenschaften eingeben!"
						Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Meldung, _
																			MessageBoxButtons.OK, _
																			MessageBoxDefaultButton.Button1, _
																			MessageBoxIcon.Information, _
																			MessageBoxDefaultButton.Button3)
					End If
				End If
			End If
			'----------------------------------
		End If

		' **************************************************************************
		' ggf. Vorbelegung der Hilfsrechenwerte für Gauss/Krüger-Abbildung
		' **************************************************************************
		' Flächenreduktion über mittl. Geländehöhe?
		If FlächenUeberMGH = False Then
			GHVorhanden = 0
		Else
			GHVorhanden = MGH
		End If

		' B is the distance of MRW from 500. MRW 0 means no position correction, and QStr ends up
		' as 1 below.
		R = MRW
		' Streckenreduktion über mittl. Geländehöhe? (wenn nicht, geht Koordinatenlage in QStr ein:
		If KooStreckenMGH = False Then
			RMgh = 0
		Else
			RMgh = MGH
		End If
		If R = 0 Then
			B = 0
		Else
			B = 500 - R
		End If

		' Out-of-range MRW only produces a warning, and the value is still used.
		If Abbildung <> Abbildungen.lokal Then
			'Test der Plausibilität und evtl. Fehlermeldung
			untergrenze = 200
			obergrenze = 800
			If R > 0 Then
				' ------------------------------------------------------------------------
				' sind mittlerer Rechts- und Hochwert auch plausibel???????"
				' -----------------------------------------------------------------------
				If R < untergrenze OrElse R > obergrenze Then
					If Silent = False Then
						Meldung = "Bitte überprüfen Sie den Rechenparameter 'mittlerer Rechtswert'!" & System.Environment.NewLine & _
									System.Environment.NewLine & _
									"Der mittlere Rechtswert ist nicht plausibel," & System.Environment.NewLine & _
									"daher sind falsche Rechenergebnisse möglich."
						Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Meldung, _
																			MessageBoxButtons.OK, _
																			MessageBoxDefaultButton.Button1, _
																			MessageBoxIcon.Information, _
																			MessageBoxDefaultButton.Button3)
					End If
				End If
			End If
		End If

		' **************************************************************************
		' m.E. eigentliche Hauptplatzierung der Berechnung der Hilfsrechenwerte...
		' **************************************************************************
		On Error Resume Next

		If Abbildung = Abbildungen.UTM Then
			' 1.99840032 equals 2·0.9996². The -0.0004 term applies the UTM scale to the factor.
			QStr = 1 + ((B ^ 2 / (1.9984003200000002 * Erdradius ^ 2)) - RMgh / 1000 / Erdradius - 0.0004) * 1000 / 1000
			Qflaeche = 1 + ((B ^ 2 / (1.9984003200000002 * Erdradius ^ 2)) - GHVorhanden / 1000 / Erdradius - 0.0004) * 1000 / 1000
			' Flächenfaktor
			Qflaeche = Qflaeche ^ 2
			If R = 0 Then
				QStr = 1
				Qflaeche = QStr ^ 2
			End If
		Else
			' Example: MRW 450 (B = 50), Erdradius 6381, MGH 300 for distances: 1 + (30.70 −
			' 47.01)/1e6 ≈ 0.9999837.
			QStr = (1.0 + ((B ^ 2 / (2 * (Erdradius / 1000) ^ 2)) - RMgh / (Erdradius / 1000)) / 1000000)
			Qflaeche = (1.0 + ((B ^ 2 / (2 * (Erdradius / 1000) ^ 2)) - GHVorhanden / (Erdradius / 1000)) / 1000000)
			' Flächenfaktor
			Qflaeche = Qflaeche ^ 2
			If MRW = 0 Then
				QStr = 1
				Qflaeche = QStr ^ 2
			End If
		End If

		' For "TH" these results replace the ones above. MGH is converted to km here and is used
		' for UTM distances regardless of KooStreckenMGH.
		If Land = "TH" Then
			If Abbildung = Abbildungen.GaußKrüger Then
				Qflaeche = 1 / (1 - ((B ^ 2) / (Erdradius ^ 2)) + 8.239999999999999E-06)
			End If
			If Abbildung = Abbildungen.UTM Then
				aflaeche = 0.9996
				RMgh = MGH / 1000.0
				QStr = aflaeche * (1 - RMgh / Erdradius + B ^ 2 / (2 * Erdradius ^ 2))
				Qflaeche = (aflaeche ^ 2) * ((1 - RMgh / Erdradius + B ^ 2 / (2 * Erdradius ^ 2)) ^ 2)
			End If
		End If
		' A local system always ends with both factors at 1, overriding everything above.
		If Abbildung = Abbildungen.lokal Then
			QStr = 1.0
			Qflaeche = QStr ^ 2
		End If

		' Derived flags are set last, even when no factor was recomputed.
		UTM = (Abbildung = Abbildungen.UTM)
		YVerteilung = Not (Land = "SH")
	End Sub
End Class
