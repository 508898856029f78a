' Holds one calculation record (type, file, date, active flag and remark) and writes it to or
' deletes it from the database through the shared access object. The ID starts at -1, meaning not
' yet stored. Speichern sets the ID to the one the database returns, and Löschen uses it. Failures
' show Fehlerdialog and return False.
Imports System.Data.SQLite

'''	<exclude />
Public NotInheritable Class Berechnung
    Public Enum Typdefinitionen
        None = 0
        Dateibeginn = Int32.MinValue
        orthogonale_Kleinpunktberechnung = 6
        Flächenberechnung = 9
        Geraden_Parallelenschnitt = 12
        Kreis_Geradenschnitt = 13
        Bogenschnitt = 14
        Kreisbogenberechnung = 15
        Transformation = 17
        Richtungswinkel_und_Entfernung = 19

        Ziele_erfassen = 103
        GPS_erfassen = 104
        Linienaustausch = 105
        Fotoaustausch = 106
    End Enum
    ''' <exclude />
    Public ID As Integer = -1
    ''' <exclude />
    Public Typ As Typdefinitionen = Typdefinitionen.Dateibeginn
    ''' <exclude />
    Public Datei As String = String.Empty
    ''' <exclude />
    Public Datum As Date = Now
    ''' <exclude />
    Public Aktiv As Boolean = True
    ''' <exclude />
    Public Bemerkung As String = String.Empty
    ''' <exclude />
    Private _Info_Ausgeben As Boolean = True
    ''' <exclude />
    Public Property Info_Ausgeben As Boolean
        Get
            ' Only the listed types report the stored flag; every other type reads False. The
            ' setter still stores the value, so it shows again if Typ changes to a listed type.
            Select Case Typ
                Case Typdefinitionen.Richtungswinkel_und_Entfernung,
                Typdefinitionen.Flächenberechnung, Typdefinitionen.Dateibeginn,
                Typdefinitionen.GPS_erfassen, Typdefinitionen.Transformation, Typdefinitionen.Ziele_erfassen
                    Return _Info_Ausgeben
                Case Else
                    Return False
            End Select
        End Get
        Set(ByVal value As Boolean)
            _Info_Ausgeben = value
        End Set
    End Property
    ''' <exclude />
    Public Function Speichern() As Boolean
        Try
            ' Records whose file name is empty, "0" or ends in "m00" (any case) are skipped
            ' silently, returning False without a dialog.
            If Datei = "" OrElse Datei.ToLower.EndsWith("m00") OrElse Datei = "0" Then Return False
            ID = Globale_Objekte.SQL_Datenbankzugriff.setBerechnung(Me)
            ' A returned ID of -1 or less counts as failure. The throw sends it to the dialog, and
            ' that ID stays in the field.
            If ID <= -1 Then Throw New System.IndexOutOfRangeException("ID < 0")
        Catch ex As Exception
            Fehlerdialog(ex, "Berechnung konnte nicht gespeichert werden!") : Return False
        End Try
        Return True
    End Function
    ''' <exclude />
    Public Function Löschen() As Boolean
        Try
            ' An unsaved record skips the delete and still returns True.
            If ID <= -1 Then Exit Try
            Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnung(Me.ID)
        Catch ex As Exception
            Fehlerdialog(ex, "Berechnung konnte nicht gelöscht werden!") : Return False
        End Try
        Return True
    End Function
    ''' <exclude />
    Public Sub New(ByVal Dateiname As String, Optional ByVal BerechnungsTyp As Typdefinitionen = Typdefinitionen.Dateibeginn)
        Datei = Dateiname
        Typ = BerechnungsTyp
    End Sub
    ''' <exclude />
    Public Sub New()

    End Sub
End Class
