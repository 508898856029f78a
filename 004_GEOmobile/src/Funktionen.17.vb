' Turns the NMEA GGA records of a GPS measurement into plane coordinates Y/X and a height Z, and
' shows the single-point measurement dialog. Koordinaten_aus_Messdaten averages every usable GGA
' epoch, or only the newest one when the antenna supports static mode, and reports the largest
' deviations to the mean and between epochs through ByRef arguments.
' ermittle_Koordinaten_zu_aktueller_Position builds one point from the newest cached GGA record.
' It applies offsets, geoid height and the optional transformation set.
' GPS_Einzelmessungsdialog_anzeigen keeps the dialog and its overlay form in shared fields, which
' the two key handlers read to forward keystrokes while the dialog is open.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.AdvancedTree
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Sockets
Imports Microsoft.WindowsCE.Forms
Imports Resco.Controls.OutlookControls
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports NorbeTia.Schnittstellen
Imports GPS_Funktionen = NorbeTia.GPS.Funktionen
Imports Basis_Funktionen = NorbeTia.Basis.Funktionen


Partial Public NotInheritable Class Funktionen

    Partial Public NotInheritable Class GPS

        ''' <summary>
        ''' Returns True only if at least one GGA record gave a result. In that case Y, X and Z hold
        ''' the mean, and the deviation arguments have been updated. The deviation arguments use
        ''' -Double.MaxValue as "not set yet". Because they are ByRef, a caller that passes values
        ''' from an earlier call keeps extending that running maximum. With no usable data, Y/X/Z
        ''' are set to zero and the deviation arguments stay as they were passed in.
        ''' </summary>
        Public Shared Function Koordinaten_aus_Messdaten(ByVal Messdaten As List(Of GPS_Datensatz), _
                                                      ByRef Y As Double, _
                                                      ByRef X As Double, _
                                                      ByRef Z As Double, _
                                                      Optional ByVal Antennenhöhe As Double = 0.0, _
                                                      Optional nur_Z_berechnen As Boolean = False, _
                                                      Optional ByVal Höhenoffset_anbringen As Boolean = False, _
                                                      Optional ByRef größte_Abweichung_zum_Mittel_Y As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_zum_Mittel_X As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_zum_Mittel_Z As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_Epochen_Y As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_Epochen_X As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_Epochen_Z As Double = -Double.MaxValue, _
                                                      Optional ByRef Geoidundulation As Double = 0, _
                                                      Optional ByVal ggf_Koordinatenlog_ausgeben As Boolean = False, _
                                                      Optional ByRef größte_Abweichung_Epochen_Lage As Double = -Double.MaxValue, _
                                                      Optional ByRef größte_Abweichung_Mittel_Lage As Double = -Double.MaxValue, _
                                                      Optional ByVal Antennenhöhe_für_Koordinatenkorrektur As Double = 0.0) _
                                                      As Boolean

            Try
                Dim n As Integer
                Dim n_gesamt As Integer
                Dim Breiten_gesamt, Längen_gesamt, Höhen_gesamt As Double
                Dim Breite_einzeln, Länge_einzeln As Double
                Dim Y_einzeln, X_einzeln, Z_einzeln As Double
                Dim Y_Aktuell, X_Aktuell, Z_Aktuell As Double
                Dim Y_Liste, X_Liste, Z_Liste As New List(Of Double)
                Dim erfolgreich As Boolean

                ' True means each epoch is projected to the plane and corrected one by one before
                ' averaging, so Y_Liste/X_Liste hold plane coordinates. False means the lists hold
                ' geographic degrees, and only the mean is projected afterwards.
                Dim Auswertung_in_Gauss_Krüger As Boolean = False

                If Not Messdaten Is Nothing AndAlso Messdaten.Count > 0 Then
                    ' Plane-wise averaging is chosen only when a correction antenna height is
                    ' given and at least one GGA record is of the extended type. The first such
                    ' record ends the search.
                    If Not Antennenhöhe_für_Koordinatenkorrektur = 0.0 Then
                        'Indikator, ob die Auswertung in Gauss-Krüger erfolgen muß oder bereits die Messdaten Gauss-Krüger-Koordinaten enthalten
                        For n = 0 To Messdaten.Count - 1
                            If Messdaten(n).Art = GPS_Datensatz.mögliche_Arten.GGA_String Then
                                If TypeOf Messdaten(n).Daten_GGA Is GPS_Datensatz.GGA_Extended Then
                                    Auswertung_in_Gauss_Krüger = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Each GGA record counts as one epoch. Records of other kinds in the list are
                    ' skipped.
                    For n = 0 To Messdaten.Count - 1
                        If Messdaten(n).Art = GPS_Datensatz.mögliche_Arten.GGA_String Then
                            ' Stays 0 unless GPS_Koordinatenkorrektur sets it. Because it is added
                            ' to the height below, the same correction reaches Z as well as Y/X.
                            Dim Korrektur As Double = 0.0
                            If nur_Z_berechnen = False Then
                                Try
                                    Breite_einzeln = GPS_Funktionen.Breite_ToDouble(Messdaten(n).Daten_GGA.Breite)
                                    ' A latitude or longitude that parses to exactly zero, or
                                    ' fails to parse, drops the whole epoch. Its height is not
                                    ' counted either, so the Y, X and Z lists keep the same
                                    ' length.
                                    If Breite_einzeln = 0 Then Continue For
                                    Länge_einzeln = GPS_Funktionen.Länge_ToDouble(Messdaten(n).Daten_GGA.Länge)
                                    If Länge_einzeln = 0 Then Continue For
                                Catch ex As Exception
                                    Continue For
                                End Try

                                ' The projected Y/X are stored back into the latitude/longitude
                                ' variables. From here on, the sums and lists hold plane values
                                ' for this epoch.
                                If Auswertung_in_Gauss_Krüger = True Then
                                    Koordinatentransformation_Geografisch_UTM(Breite_einzeln, Länge_einzeln, Y_einzeln, X_einzeln, False)

                                    If TypeOf Messdaten(n).Daten_GGA Is GPS_Datensatz.GGA_Extended Then
                                        GPS_Funktionen.GPS_Koordinatenkorrektur(Y_einzeln, X_einzeln, Korrektur, CType(Messdaten(n).Daten_GGA, GPS_Datensatz.GGA_Extended), Antennenhöhe_für_Koordinatenkorrektur)
                                    End If
                                    Breite_einzeln = Y_einzeln
                                    Länge_einzeln = X_einzeln
                                End If

                                Breiten_gesamt += Breite_einzeln
                                Längen_gesamt += Länge_einzeln

                                Y_Liste.Add(Breite_einzeln)
                                X_Liste.Add(Länge_einzeln)
                            End If

                            ' Height per epoch: GGA height plus correction, minus the antenna's
                            ' height offset, plus the GGA geoid undulation if the antenna is set
                            ' to add it. Example: 52.30 + 0.00 − 0.10 = 52.20 m.
                            Z_einzeln = Messdaten(n).Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel + Korrektur
                            If Not Globale_Objekte.GPS_Antenne Is Nothing Then
                                Z_einzeln -= Globale_Objekte.GPS_Antenne.Höhenoffset
                                If Globale_Objekte.GPS_Antenne.GGA_Geoidundulation_addieren = True Then
                                    Z_einzeln += Messdaten(n).Daten_GGA.Geoidundulation
                                End If
                            End If

                            Höhen_gesamt += Z_einzeln

                            Z_Liste.Add(Z_einzeln)

                            'neue GGA-Zeile wurde in der Liste gefunden (Anfang der Epoche)
                            n_gesamt += 1
                        End If
                    Next

                    'Im statischen Modus gibt es nur eine Satzepoche
                    If Not Globale_Objekte.Antennentest_läuft Then
                        ' In static mode, everything gathered above is thrown away and only the
                        ' newest usable GGA record is evaluated. The plane-wise flag is reset, so
                        ' that record is averaged as degrees and projected below without a
                        ' per-epoch correction. During an antenna test, this block is skipped and
                        ' all epochs stay.
                        If Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso Globale_Objekte.GPS_Antenne.Unterstützt_StatischenModus Then
                            n_gesamt = 0
                            Auswertung_in_Gauss_Krüger = False
                            Breiten_gesamt = 0
                            Längen_gesamt = 0
                            Höhen_gesamt = 0

                            Y_Liste.Clear()
                            X_Liste.Clear()
                            Z_Liste.Clear()

                            'Reihenfolge der Auswertung: den letzten Datensatz in der Liste auswerten
                            For n = Messdaten.Count - 1 To 0 Step -1
                                ' Scans backwards and leaves at the first GGA record with a usable
                                ' position, so n_gesamt ends at most at 1. With nur_Z_berechnen
                                ' set, the newest GGA record is taken without checking its
                                ' position.
                                If Messdaten(n).Art = GPS_Datensatz.mögliche_Arten.GGA_String Then
                                    If nur_Z_berechnen = False Then
                                        Try
                                            Y_Aktuell = GPS_Funktionen.Breite_ToDouble(Messdaten(n).Daten_GGA.Breite)
                                            If Y_Aktuell = 0 Then Continue For
                                            X_Aktuell = GPS_Funktionen.Länge_ToDouble(Messdaten(n).Daten_GGA.Länge)
                                            If X_Aktuell = 0 Then Continue For
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                        Breiten_gesamt += Y_Aktuell
                                        Längen_gesamt += X_Aktuell

                                        Y_Liste.Add(Y_Aktuell)
                                        X_Liste.Add(X_Aktuell)
                                    End If

                                    ' Same height rule as the averaging loop, but without
                                    ' Korrektur, because no coordinate correction is made in
                                    ' static mode.
                                    Z_Aktuell = CDbl(Messdaten(n).Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel)
                                    If Not Globale_Objekte.GPS_Antenne Is Nothing Then
                                        Z_Aktuell -= Globale_Objekte.GPS_Antenne.Höhenoffset
                                        If Globale_Objekte.GPS_Antenne.GGA_Geoidundulation_addieren = True Then
                                            Z_Aktuell += CDbl(Messdaten(n).Daten_GGA.Geoidundulation)
                                        End If
                                    End If
                                    Höhen_gesamt += Z_Aktuell

                                    Z_Liste.Add(Z_Aktuell)

                                    'neue GGA-Zeile wurde in der Liste gefunden (Anfang der Epoche)
                                    n_gesamt += 1

                                    Exit For 'schon den neuesten Wert gefunden
                                End If
                            Next
                        End If
                    End If
                End If

                ' n_gesamt is 0 when the data was empty or no record was usable. The Else branch
                ' then reports failure.
                If n_gesamt > 0 Then
                    X_einzeln = Längen_gesamt / n_gesamt
                    Y_einzeln = Breiten_gesamt / n_gesamt

                    ' Degree sums are averaged first and the mean is projected once. Plane sums
                    ' are already the result. With nur_Z_berechnen the sums stay 0, so Y/X come
                    ' from projecting zero.
                    If Not Auswertung_in_Gauss_Krüger Then
                        'Koordinatentransformation Geografische Koordinaten -> UTM-Koordinaten (Y/X)
                        Koordinatentransformation_Geografisch_UTM(Y_einzeln, X_einzeln, Y, X, True)
                    Else
                        Y = Y_einzeln
                        X = X_einzeln
                    End If

                    ' Mean height is taken over the same epochs as the position.
                    Z = Basis_Funktionen.FNS(Höhen_gesamt / n_gesamt)

                    Dim Breiten_Liste_Ebene As New List(Of Double)
                    Dim Längen_Liste_Ebene As New List(Of Double)

                    Dim Y_aktuell_Ebene, X_aktuell_Ebene, Differenzwinkel_Klm As Double

                    ' Re-projects each epoch into the plane (unless it already is), so that
                    ' deviations are measured in plane units against the mean Y/X. The plane lists
                    ' built here are also used by the epoch comparison and the log.
                    For n = 0 To Y_Liste.Count - 1
                        If Not Auswertung_in_Gauss_Krüger Then
                            'Koordinatentransformation Geografische Koordinaten -> UTM-Koordinaten (Y/X)
                            Koordinatentransformation_Geografisch_UTM(Y_Liste(n), X_Liste(n), Y_aktuell_Ebene, X_aktuell_Ebene, False)
                        Else
                            Y_aktuell_Ebene = Y_Liste(n)
                            X_aktuell_Ebene = X_Liste(n)
                        End If

                        ' Signed difference mean minus epoch. Only the value with the largest
                        ' magnitude is kept, sign included. Example: mean Y 100.00, epochs 99.98
                        ' and 100.03 give +0.02 and −0.03, so −0.03 is stored.
                        Dim Differenz_Y As Double = Y - Basis_Funktionen.FNS(Y_aktuell_Ebene)
                        Dim Differenz_X As Double = X - Basis_Funktionen.FNS(X_aktuell_Ebene)

                        Differenzwinkel_Klm = Math.Sqrt((Differenz_Y * Differenz_Y) + (Differenz_X * Differenz_X))
                        ' Radial distance of this epoch to the mean. It needs no sentinel test,
                        ' because any distance is larger than the initial -Double.MaxValue.
                        If Differenzwinkel_Klm > größte_Abweichung_Mittel_Lage Then größte_Abweichung_Mittel_Lage = Differenzwinkel_Klm

                        'die größte Abweichung dieser Epoche bei betrachteter Koordinate zur jeweils größten Abweichung aller Epochen vergleichen
                        If größte_Abweichung_zum_Mittel_Y = -Double.MaxValue OrElse Math.Abs(Differenz_Y) > Math.Abs(größte_Abweichung_zum_Mittel_Y) Then
                            größte_Abweichung_zum_Mittel_Y = Differenz_Y
                        End If
                        If größte_Abweichung_zum_Mittel_X = -Double.MaxValue OrElse Math.Abs(Differenz_X) > Math.Abs(größte_Abweichung_zum_Mittel_X) Then
                            größte_Abweichung_zum_Mittel_X = Differenz_X
                        End If

                        Breiten_Liste_Ebene.Add(Y_aktuell_Ebene)
                        Längen_Liste_Ebene.Add(X_aktuell_Ebene)
                    Next

                    ' Height deviation to the mean, kept in the same way: signed, and largest
                    ' magnitude wins.
                    For n = 0 To Z_Liste.Count - 1
                        Dim Differenz_Z As Double = Z - Basis_Funktionen.FNS(Z_Liste(n))

                        If größte_Abweichung_zum_Mittel_Z = -Double.MaxValue OrElse Math.Abs(Differenz_Z) > Math.Abs(größte_Abweichung_zum_Mittel_Z) Then
                            größte_Abweichung_zum_Mittel_Z = Differenz_Z
                        End If
                    Next

                    ' Compares every pair of epochs. Each pair is visited twice, as (m,n) and
                    ' (n,m), which does not change a maximum. The cost grows with the square of
                    ' the epoch count. With fewer than two epochs, the epoch deviations keep their
                    ' incoming values.
                    If Breiten_Liste_Ebene.Count >= 2 Then
                        Dim Differenz_Y, Differenz_X As Double
                        Dim Differenzwinkel As Double
                        'Index für erste Epoche
                        For m As Integer = 0 To Breiten_Liste_Ebene.Count - 1
                            'schachtelnde Schleife -> ein Schleifendurchgang für jede Epoche
                            For n = 0 To Breiten_Liste_Ebene.Count - 1
                                'Abweichung nur berechnen, wenn ungleicher Index -> sonst immer 0
                                If Not n = m Then
                                    ' Absolute differences, so these maxima are never negative
                                    ' once set.
                                    Differenz_Y = Math.Abs(Breiten_Liste_Ebene(m) - Breiten_Liste_Ebene(n))
                                    Differenz_X = Math.Abs(Längen_Liste_Ebene(m) - Längen_Liste_Ebene(n))

                                    'ist dieser Wert für die Abweichung zweier Epochen voneinander größer als der bisher berechnete?
                                    If größte_Abweichung_Epochen_Y = -Double.MaxValue OrElse Differenz_Y > Math.Abs(größte_Abweichung_Epochen_Y) Then
                                        größte_Abweichung_Epochen_Y = Differenz_Y
                                    End If
                                    If größte_Abweichung_Epochen_X = -Double.MaxValue OrElse Differenz_X > Math.Abs(größte_Abweichung_Epochen_X) Then
                                        größte_Abweichung_Epochen_X = Differenz_X
                                    End If

                                    Differenzwinkel = 0.0
                                    Dim Distanz As Double = 0.0
                                    ' The value Richtungswinkel writes into its first argument for
                                    ' this pair of plane points is kept as the largest position
                                    ' deviation between epochs.
                                    Richtungswinkel(Differenzwinkel, Distanz, Breiten_Liste_Ebene(m), Längen_Liste_Ebene(m), Breiten_Liste_Ebene(n), Längen_Liste_Ebene(n), True, 1.0)
                                    If Differenzwinkel > größte_Abweichung_Epochen_Lage Then größte_Abweichung_Epochen_Lage = Differenzwinkel
                                End If
                            Next
                        Next
                    End If

                    ' Same pairwise maximum for heights. Example: heights 10.00, 10.04 and 9.97
                    ' give 0.07 m.
                    If Z_Liste.Count >= 2 Then
                        Dim Differenz_Z As Double
                        'Index für erste Epoche
                        For m As Integer = 0 To Z_Liste.Count - 1
                            'schachtelnde Schleife -> ein Schleifendurchgang für jede Epoche
                            For n = 0 To Z_Liste.Count - 1
                                'Abweichung nur berechnen, wenn ungleicher Index -> sonst immer 0
                                If Not n = m Then
                                    Differenz_Z = Math.Abs(Z_Liste(m) - Z_Liste(n))

                                    'ist dieser Wert für die Abweichung zweier Epochen voneinander größer als der bisher berechnete?
                                    If größte_Abweichung_Epochen_Z = -Double.MaxValue OrElse Differenz_Z > Math.Abs(größte_Abweichung_Epochen_Z) Then
                                        größte_Abweichung_Epochen_Z = Differenz_Z
                                    End If
                                End If
                            Next
                        Next
                    End If

                    ' Writes a semicolon-separated row per epoch only when the caller asks for it
                    ' and the INI switch for the coordinate log is on. The rows are followed by
                    ' the result and the maxima.
                    If ggf_Koordinatenlog_ausgeben AndAlso GPS_Koordinaten_Log Then
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "LfdNr;dM;dYM;dXM;im Radius;Y;X;Z", Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Dim dYM, dXM, dM As Double
                        For n = 0 To Breiten_Liste_Ebene.Count - 1
                            dYM = Basis_Funktionen.FNS(Breiten_Liste_Ebene(n)) - Y
                            dXM = Basis_Funktionen.FNS(Längen_Liste_Ebene(n)) - X
                            dM = Math.Sqrt((dYM * dYM) + (dXM * dXM))
                            ' Tolerance radius is half the allowed epoch deviation. Example: with
                            ' a maximum of 0.04 the radius is 0.02, so dM = 0.015 is logged as JA.
                            Dim Abstand_zulässig As Double = CDbl(Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max) / 2.0
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, _
                                                        n + 1 & ";" _
                                                      & Basis_Funktionen.FNS(dM) & ";" _
                                                      & Basis_Funktionen.FNS(dYM) & ";" _
                                                      & Basis_Funktionen.FNS(dXM) & ";" _
                                                      & If(dM <= Abstand_zulässig, "JA", "NEIN") & ";" _
                                                      & Basis_Funktionen.FNS(Breiten_Liste_Ebene(n)) & ";" _
                                                      & Basis_Funktionen.FNS(Längen_Liste_Ebene(n)) & ";" _
                                                      & Basis_Funktionen.FNS(Z_Liste(n)), _
                                                        Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Next
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        ' In static mode the plane lists hold a single entry, and that entry is
                        ' logged as the result instead of the mean.
                        If Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso Globale_Objekte.GPS_Antenne.Unterstützt_StatischenModus AndAlso Breiten_Liste_Ebene.Count > 0 Then
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Y (StaticMode): " & Basis_Funktionen.FNS(Breiten_Liste_Ebene.Item(Breiten_Liste_Ebene.Count - 1)), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "X (StaticMode): " & Basis_Funktionen.FNS(Längen_Liste_Ebene.Item(Längen_Liste_Ebene.Count - 1)), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Z (StaticMode): " & Basis_Funktionen.FNS(Z_Liste.Item(Z_Liste.Count - 1)), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Else
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Y Mittel: " & Y, Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "X Mittel: " & X, Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                            Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Z Mittel: " & Z, Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        End If
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "max. dY Epochen: " & Basis_Funktionen.FNS(größte_Abweichung_Epochen_Y), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "max. dX Epochen: " & Basis_Funktionen.FNS(größte_Abweichung_Epochen_X), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "max. dL Epochen: " & Basis_Funktionen.FNS(größte_Abweichung_Epochen_Lage), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "max. dZ Epochen: " & Basis_Funktionen.FNS(größte_Abweichung_Epochen_Z), Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                        Basis_Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Basis_Funktionen.eLogdatei_Datumsausgabe.Standard)
                    End If

                    ' A slant-measuring antenna outside static mode subtracts the correction
                    ' antenna height. All other cases subtract the plain antenna height. Exactly
                    ' one of the two is applied.
                    If Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso Globale_Objekte.GPS_Antenne.Verwendet_Schrägmessung AndAlso Not Globale_Objekte.GPS_Antenne.Unterstützt_StatischenModus Then
                        Z -= Antennenhöhe_für_Koordinatenkorrektur
                    Else
                        Z -= Antennenhöhe
                    End If

                    ' The global height offset from the parameters is subtracted only on request.
                    If Höhenoffset_anbringen Then Z -= Globale_Objekte.Parameter.GPS_Höhenoffset

                    ' The geoid height at the resulting plane position is only returned to the
                    ' caller here. It is not applied to Z.
                    Geoidundulation = Geoid_Höhen_SQLite.Geoid_Höhe(Y, X, False)

                    erfolgreich = True
                Else
                    ' No usable epoch: outputs are zeroed so the caller never sees stale
                    ' coordinates.
                    X = 0.0
                    Y = 0.0
                    Z = 0.0
                    erfolgreich = False
                End If

                Return erfolgreich
            Catch ex As Exception
                ' Any exception is shown to the user and reported as failure with zeroed
                ' coordinates.
                Fehlerdialog(ex, "Fehler bei der Ermittlung der Koordinaten anhand der GPS-Daten!")

                X = 0.0
                Y = 0.0
                Z = 0.0

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds a single point from the newest GGA record in GPS_Daten, without averaging. If the
        ''' cache has no GGA record, the returned object is left as newly constructed.
        ''' </summary>
        Public Shared Function ermittle_Koordinaten_zu_aktueller_Position(ByVal Antennenhöhe As Double, _
                                                      ByVal letzte_Höhendifferenz As Double, _
                                                      ByVal GPS_Daten As List(Of GPS_Datensatz)) _
                                                      As frmGPS_Messung.PNR_gemittelte_Koordinaten

            Dim gps_Punktdaten As New frmGPS_Messung.PNR_gemittelte_Koordinaten()
            ' Only the most recent GGA record is used. Older epochs in the list have no influence.
            Dim aktuellster_GGA_Extended As GPS_Datensatz = GPS_Funktionen.Hole_aktuellsten_Satz_aus_Cache(GPS_Daten, GPS_Datensatz.mögliche_Arten.GGA_String)
            If Not aktuellster_GGA_Extended Is Nothing Then
                Dim Breite, Länge As Double
                Breite = GPS_Funktionen.Breite_ToDouble(aktuellster_GGA_Extended.Daten_GGA.Breite)
                Länge = GPS_Funktionen.Länge_ToDouble(aktuellster_GGA_Extended.Daten_GGA.Länge)
                Try
                    ' Decimal degrees, as the sun angle of the stake-out reads them.
                    gps_Punktdaten.GGA_Breite = Breite
                    gps_Punktdaten.GGA_Länge = Länge
                Catch ex As Exception

                End Try
                ' Projects straight into the result's Y/X fields, so the coordinate correction
                ' below changes them in place.
                Koordinatentransformation_Geografisch_UTM(Breite, Länge, gps_Punktdaten.Y, gps_Punktdaten.X, False)
                Dim Korrektur As Double = 0.0


                ' The correction is applied only for extended GGA records, using the given antenna
                ' height. Otherwise Korrektur stays 0.
                If TypeOf aktuellster_GGA_Extended.Daten_GGA Is GPS_Datensatz.GGA_Extended Then
                    GPS_Funktionen.GPS_Koordinatenkorrektur(gps_Punktdaten.Y, gps_Punktdaten.X, Korrektur, CType(aktuellster_GGA_Extended.Daten_GGA, GPS_Datensatz.GGA_Extended), Antennenhöhe)
                End If

                ' Globale_Objekte.GPS_Antenne is dereferenced directly here, so a configured
                ' antenna is a precondition. Z = GGA height + correction − antenna height −
                ' antenna offset − global height offset, then minus letzte_Höhendifferenz.
                gps_Punktdaten.Z = aktuellster_GGA_Extended.Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel + Korrektur - Antennenhöhe - Globale_Objekte.GPS_Antenne.Höhenoffset - Globale_Objekte.Parameter.GPS_Höhenoffset

                gps_Punktdaten.Z -= letzte_Höhendifferenz

                ' Optionally adds the undulation reported in the GGA record, before the geoid
                ' height from the database is subtracted below.
                If Globale_Objekte.GPS_Antenne.GGA_Geoidundulation_addieren Then
                    gps_Punktdaten.Z += aktuellster_GGA_Extended.Daten_GGA.Geoidundulation
                End If

                ' Unlike Koordinaten_aus_Messdaten, this method subtracts the database geoid
                ' height from Z.
                Dim Geoidundulation As Double = Geoid_Höhen_SQLite.Geoid_Höhe(gps_Punktdaten.Y, gps_Punktdaten.X, False)
                gps_Punktdaten.Z -= Geoidundulation

                If Not Globale_Objekte.Transformationssatz_für_GPS Is Nothing Then
                    ' Applied last, to the finished X/Y/Z. The arguments are passed in the order
                    ' X, Y, Z.
                    Globale_Objekte.Transformationssatz_für_GPS.Transformiere_Einzelpunkt(gps_Punktdaten.X, gps_Punktdaten.Y, gps_Punktdaten.Z)
                End If
            End If

            Return gps_Punktdaten
        End Function

        ''' <summary>
        ''' Blocks until the dialog control sets a DialogResult other than None. The UI stays
        ''' responsive by sleeping and pumping messages. Returns True only for OK, and then replaces
        ''' gemessener_Punkt with the dialog's point data.
        ''' </summary>
        Public Shared Function GPS_Einzelmessungsdialog_anzeigen(ByRef gemessener_Punkt As GPS_Punkt, ByVal Antennenhöhe As Double) As Boolean
            Cursor_Waitcursor()
            Application.DoEvents()

            ' The shared fields are what the two key handlers below read. They must be set before
            ' the form is shown and receives keys.
            _GPS_Einzelmessungsdialog = New ctrlGPS_Einzelmessung()
            _GPS_Einzelmessungsdialog_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm()
            ' KeyPreview lets the overlay form see keys first, so that its handlers can forward
            ' them to the dialog control.
            _GPS_Einzelmessungsdialog_OverlayForm.KeyPreview = True
            _GPS_Einzelmessungsdialog.Location = zentrierte_Location_für_Control(_GPS_Einzelmessungsdialog, Nothing)
            _GPS_Einzelmessungsdialog.Antennenhöhe = Antennenhöhe
            _GPS_Einzelmessungsdialog_OverlayForm.FormBorderStyle = FormBorderStyle.None
            _GPS_Einzelmessungsdialog_OverlayForm.Controls.Add(_GPS_Einzelmessungsdialog)
            _GPS_Einzelmessungsdialog_OverlayForm.Show()

            Cursor_Default()
            Application.DoEvents()

            ' The geoid database stays open for the whole time the dialog is shown, and is closed
            ' again only after the wait loop ends.
            Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)

            Dim erfolgreich As Boolean
            Try
                _GPS_Einzelmessungsdialog.cmdMessung_StartStop.Focus()
                ' Polls the result at the interval set in UserControls_Update_Intervall_ms. An
                ' exception in the loop is reported and the result is then read as it stands.
                While _GPS_Einzelmessungsdialog.DialogResult = DialogResult.None
                    Threading.Thread.Sleep(UserControls_Update_Intervall_ms)
                    Application.DoEvents()
                End While
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler im GPS-Einzelmessungsdialog aufgetreten!")
            End Try

            ' Any result other than OK, including one left at None after an exception, returns
            ' False and leaves gemessener_Punkt unchanged.
            erfolgreich = (_GPS_Einzelmessungsdialog.DialogResult = DialogResult.OK)
            If erfolgreich Then
                If gemessener_Punkt Is Nothing Then
                    gemessener_Punkt = New GPS_Punkt(0.0)
                End If
                gemessener_Punkt = _GPS_Einzelmessungsdialog.GPS_Punktdaten
            End If

            ' Closed before the control is cleaned up, mirroring the open above.
            Geoid_Höhen_SQLite.Geoid_DB_schließen()

            _GPS_Einzelmessungsdialog.Schließen_und_Aufräumen()
            _GPS_Einzelmessungsdialog.Dispose()
            ' Setting the shared fields to Nothing turns the key handlers into no-ops for keys
            ' that arrive after the dialog has closed.
            _GPS_Einzelmessungsdialog = Nothing

            _GPS_Einzelmessungsdialog_OverlayForm.Close()
            _GPS_Einzelmessungsdialog_OverlayForm.Dispose()
            _GPS_Einzelmessungsdialog_OverlayForm = Nothing

            Application.DoEvents()

            Return erfolgreich
        End Function

        ''' <summary>
        ''' Forwards key-down events from the overlay form to the dialog control while a dialog
        ''' exists.
        ''' </summary>
        Private Shared Sub _GPS_Einzelmessungsdialog_OverlayForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _GPS_Einzelmessungsdialog_OverlayForm.KeyDown
            If Not _GPS_Einzelmessungsdialog Is Nothing Then
                _GPS_Einzelmessungsdialog.KeyDown(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' Forwards character input in the same way as the key-down handler.
        ''' </summary>
        Private Shared Sub _GPS_Einzelmessungsdialog_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _GPS_Einzelmessungsdialog_OverlayForm.KeyPress
            If Not _GPS_Einzelmessungsdialog Is Nothing Then
                _GPS_Einzelmessungsdialog.KeyPress(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' The coordinate log is always written to a fixed file name in the program directory.
        ''' </summary>
        Public Shared ReadOnly Property GPS_Koordinaten_Log_Dateiname() As String
            Get
                Return Path.Combine(Globale_Objekte.ProgrammPfad, "GPS_Koordinatenlog.txt")
            End Get
        End Property

        Public Shared ReadOnly Property GPS_Koordinaten_Log() As Boolean
            Get
                ' Logging is on if either the coordinate-log switch or the antenna-test switch in
                ' the INI is exactly "1".
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Logdatei_Koordinaten) = "1" OrElse GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Antennentest) = "1" Then
                    Return True
                End If
                Return False
            End Get
        End Property

    End Class

End Class
