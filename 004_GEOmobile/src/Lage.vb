''' <summary>
''' Lage holds one position with its ALKIS attributes and saves or deletes itself through the
''' database access object, reporting failures by message box. Lagestatus describes a position
''' status and derives scale factors for distances and areas. Berechne_Faktoren copies the
''' projection, earth radius, mean easting and mean terrain height into its clsFaktoren instance,
''' then calls MFaktorenBerechnen, which writes QStr and Qflaeche. The earth radius falls back to a
''' configuration value when unset.
''' </summary>
Public NotInheritable Class Lage

#Region "Deklarationen"

    Public ID As Integer = - 1
    Public Punkt_ID As Integer = - 1
    Public Lagestatus As String = String.Empty
    Public ALKIS_Genauigkeitsstufe As String = String.Empty
    Public ALKIS_Koordinatenstatus As String = String.Empty
    Public ALKIS_Description As String = String.Empty
    Public Y As Double
    Public X As Double

    Public ist_Alt_Lage As Boolean

    Public entstanden_bei_BerechnungsschrittID As Integer

#End Region


#Region "Methoden"

    Public Function Speichern(Optional ByVal P_ID As Integer = - 1, Optional ByVal SQL_Datenbankzugriff As SQL_Datenbankzugriff = Nothing, Optional ByVal ID_aktualisieren As Boolean = True) As Boolean

        Try
            ' Only a P_ID above zero replaces Punkt_ID; passing 0 leaves the stored value
            ' unchanged.
            If P_ID > 0 Then Me.Punkt_ID = P_ID

            If Me.Punkt_ID > 0 Then
                If SQL_Datenbankzugriff Is Nothing Then SQL_Datenbankzugriff = Globale_Objekte.SQL_Datenbankzugriff
                Me.ID = SQL_Datenbankzugriff.setLage(Me, Punkt_ID, ID_aktualisieren)
                ' As with heights, a non-positive ID is treated as an error only when
                ' ID_aktualisieren is True.
                If ID_aktualisieren AndAlso Me.ID <= 0 Then
                    Messagebox_mit_Standardbuttons_anzeigen("Lage konnte nicht gespeichert werden!" & Environment.NewLine & "ID <= 0", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                    Return False
                End If
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Lage konnte nicht gespeichert werden!" & Environment.NewLine & "Punkt_ID <= 0", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                Return False
            End If
        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Lage konnte nicht gespeichert werden!" & Environment.NewLine & "Fehler: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
            Return False
        End Try

        Return True
    End Function

    Public Function Löschen() As Boolean
        Try
            ' The stored ID is passed as it is; only an exception makes the method return False.
            Globale_Objekte.SQL_Datenbankzugriff.deleteLage(Me.ID)
        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Lage konnte nicht gelöscht werden!" & Environment.NewLine & "Fehler: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
            Return False
        End Try
        Return True
    End Function

#End Region

End Class

Public NotInheritable Class Lagestatus

#Region "Enumerationen"

    ''' <summary>
    ''' Berechne_Faktoren maps GK and UTM to the matching clsFaktoren.Abbildungen value. Every other
    ''' member, including keine, becomes lokal.
    ''' </summary>
    Public Enum Abbildungsvorschriften
        GK
        UTM
        lokal
        keine
    End Enum

    Public Class clsFaktoren

        Public Enum Abbildungen As Byte
            GaußKrüger = 0
            UTM = 1
            lokal = 2
        End Enum

        Public Enum HöhenAbbildungen As Byte
            NormalNull = 0
            Ellipsoidisch = 1
        End Enum

        ''' <summary>
        ''' QStr and Qflaeche start at 1. MFaktorenBerechnen overwrites them unless it exits early
        ''' on a zero Erdradius.
        ''' </summary>
        Public QStr As Double = 1
        Public Qflaeche As Double = 1
        ''' <summary>
        ''' Erdradius is in kilometres. MFaktorenBerechnen accepts values from 6370 to 6390 and
        ''' replaces anything else by 6382 for UTM or 6381 for the other projections.
        ''' </summary>
        Public Erdradius As Integer = 6382
        Public UTM As Boolean
        Public MRW As Double
        Public KooStreckenMRW As Boolean
        Public KooStreckenMGH As Boolean
        Public FlächenUeberMGH As Boolean
        Public MGH As Double
        Public Land As String
        Public Abbildung As Abbildungen

        Public Sub MFaktorenBerechnen()
            Dim Abstand_MRW, Höhe_Flächen, Höhe_Strecken, MRW_km As Double

            Dim isValid As Boolean = True
            ' Comparing an Integer to Nothing tests for 0, so a zero radius leaves QStr and
            ' Qflaeche at whatever values they held before.
            If Erdradius = Nothing Then Exit Sub

            If Not Erdradius = Nothing Then
                If Erdradius < 6370 OrElse Erdradius > 6390 Then isValid = False
            End If

            If Not isValid Then
                If Abbildung = Abbildungen.UTM Then
                    Erdradius = 6382
                Else
                    Erdradius = 6381
                End If
            End If

            ' For Land "TH" with UTM, area factors always use the mean height, whatever value the
            ' caller gave FlächenUeberMGH.
            If Land = "TH" Then
                If Abbildung = Abbildungen.UTM Then
                    If FlächenUeberMGH = False Then FlächenUeberMGH = True
                End If
            End If

            ' Abstand_MRW is the offset of MRW from 500, Höhe_Flächen the height used for areas,
            ' and Höhe_Strecken the height used for distances.
            If FlächenUeberMGH = False Then Höhe_Flächen = 0 Else Höhe_Flächen = MGH

            MRW_km = MRW
            If KooStreckenMGH = False Then Höhe_Strecken = 0 Else Höhe_Strecken = MGH
            ' An MRW of 0 gives an offset of 0. Otherwise the offset is 500 - MRW, so an MRW of
            ' 400 gives 100.
            If MRW_km = Nothing Then Abstand_MRW = 0 Else Abstand_MRW = 500 - MRW_km

            ' From here on, a runtime error skips only the failing statement, so an affected
            ' factor keeps its earlier value.
            On Error Resume Next
            If Abbildung = Abbildungen.UTM Then
                'Berechnung von Qstr und QFlächen
                QStr = 1 + ((Abstand_MRW ^ 2 / (1.9984003200000002 * CDbl(Erdradius) ^ 2)) - Höhe_Strecken / 1000 / CDbl(Erdradius) - 0.0004) * 1000 / 1000
                Qflaeche = 1 + ((Abstand_MRW ^ 2 / (1.9984003200000002 * CDbl(Erdradius) ^ 2)) - (Höhe_Flächen / 1000) / CDbl(Erdradius) - 0.0004) * 1000 / 1000
                Qflaeche = Qflaeche ^ 2
                ' A zero MRW resets both factors to 1.
                If MRW_km = Nothing Then
                    QStr = 1
                    Qflaeche = QStr ^ 2
                End If
            Else
                ' Example: Erdradius 6381, MRW 400 and MGH 300 with both flags set give Abstand_MRW
                ' 100 and QStr = 1 + 0.0001228 - 0.0000470 = 1.0000758, and Qflaeche about
                ' 1.0001516.
                QStr = 1 + ((Abstand_MRW ^ 2 / (2 * (Erdradius / 1000) ^ 2)) - (Höhe_Strecken / (Erdradius / 1000))) / 1000000
                Qflaeche = 1 + ((Abstand_MRW ^ 2 / (2 * (Erdradius / 1000) ^ 2)) - (Höhe_Flächen / (Erdradius / 1000))) / 1000000
                Qflaeche = Qflaeche ^ 2
                ' This tests MRW itself, which holds the same value as MRW_km.
                If MRW = Nothing Then
                    QStr = 1
                    Qflaeche = QStr ^ 2
                End If
            End If

            If Land = "TH" Then
                ' For Land "TH" with Gauß-Krüger, only the area factor is replaced by this closed
                ' form; QStr from the branch above is kept.
                If Abbildung = Abbildungen.GaußKrüger Then Qflaeche = 1 / (1 - (Abstand_MRW ^ 2 / CDbl(Erdradius) ^ 2) + (0.0000082399999999999996))
                If Abbildung = Abbildungen.UTM Then
                    ' For Land "TH" with UTM, both factors are recomputed from the UTM scale
                    ' factor of UTMUmrechner. MGH is divided by 1000 against the kilometre radius.
                    ' This overrides the branch above and ignores both MGH flags.
                    Dim M0 As Double = UTMUmrechner.UTMScaleFactor
                    Höhe_Strecken = MGH / 1000
                    QStr = M0 * (1 - (Höhe_Strecken / Erdradius) + (Abstand_MRW ^ 2 / (2 * CDbl(Erdradius) ^ 2)))
                    Qflaeche = (M0 ^ 2) * (1 - (Höhe_Strecken / (Erdradius)) + (Abstand_MRW ^ 2 / (2 * CDbl(Erdradius) ^ 2))) ^ 2
                End If
            End If
            ' Local projections always end with both factors equal to 1, whatever was computed
            ' before.
            If Abbildung = Abbildungen.lokal Then
                QStr = 1
                Qflaeche = QStr ^ 2
            End If

            ' The UTM flag is refreshed from Abbildung on every run.
            UTM = (Abbildung = Abbildungen.UTM)

        End Sub

    End Class

#End Region


#Region "Deklarationen"

    Public ID As Integer = - 1
    Public LST As String = ""
    Public Wert As String = ""
    Public Abbildungsvorschrift As Abbildungsvorschriften = Abbildungsvorschriften.keine
    Public Fehlergrenze As String = ""
    Public mittlerer_Rechtswert As Double
    Public mittlere_Gelände_Höhe As Double

    Public Faktoren As New clsFaktoren

    ''' <summary>
    ''' A value of 0 means no radius has been set yet; the Erdradius getter then loads one from the
    ''' configuration.
    ''' </summary>
    Private _Erdradius As Integer = 0

#End Region


#Region "Eigenschaften"

    Public Property Erdradius() As Integer
        Set(ByVal value As Integer)
            _Erdradius = value
        End Set
        Get
            ' An unset radius is read from the configuration and cached. CInt throws if that value
            ' is not numeric, and a configured 0 causes the value to be read again on every
            ' access.
            If _Erdradius = Nothing Then
                'Zuerst Wert aus INI-Datei abrufen. Ggf. ist es ein abweichender Erdradius.
                _Erdradius = CInt(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Erdradius))
            End If
            Return _Erdradius
        End Get
    End Property

#End Region


#Region "Methoden"

    Public Sub Berechne_Faktoren()

        Select Case Me.Abbildungsvorschrift
            Case Abbildungsvorschriften.GK
                Me.Faktoren.Abbildung = clsFaktoren.Abbildungen.GaußKrüger
            Case Abbildungsvorschriften.UTM
                Me.Faktoren.Abbildung = clsFaktoren.Abbildungen.UTM
            Case Else
                Me.Faktoren.Abbildung = clsFaktoren.Abbildungen.lokal
        End Select

        ' Reading Erdradius here can trigger the configuration lookup.
        Me.Faktoren.Erdradius = Me.Erdradius
        Me.Faktoren.MRW = Me.mittlerer_Rechtswert
        Me.Faktoren.MGH = Me.mittlere_Gelände_Höhe

        Try
            ' If Parameter.Bundesland throws, Land becomes empty and the "TH" rules in
            ' MFaktorenBerechnen are skipped.
            Me.Faktoren.Land = Parameter.Bundesland
        Catch ex As Exception
            Me.Faktoren.Land = String.Empty
        End Try

        ' Both distance flags are forced on, so distance factors always include the mean terrain
        ' height. FlächenUeberMGH is left as it was.
        Me.Faktoren.KooStreckenMRW = True
        Me.Faktoren.KooStreckenMGH = True

        Me.Faktoren.MFaktorenBerechnen()

    End Sub

#End Region

End Class
