''' <summary>
''' Höhe holds one height record tied to a point. Its Speichern and Löschen pass it to the database
''' access object and report any failure in a message box instead of throwing. Höhenstatus is a
''' plain record of a height status with its label and undulation table name.
''' </summary>
Public NotInheritable Class Höhe

#Region "Deklarationen"

    Public ID As Integer = - 1
    Public Punkt_ID As Integer = - 1
    Public Höhenstatus As String = String.Empty
    Public ci As Double

    Public ist_Alt_Höhe As Boolean

    Public entstanden_bei_BerechnungsschrittID As Integer

#End Region


#Region "Methoden"

    Public Function Speichern(Optional ByVal P_ID As Integer = - 1, Optional ByVal SQL_Datenbankzugriff As SQL_Datenbankzugriff = Nothing, Optional ByVal ID_aktualisieren As Boolean = True) As Boolean

        Try
            ' P_ID replaces Punkt_ID whenever it is zero or greater, whereas Lage.Speichern
            ' requires it to be above zero. A P_ID of 0 is therefore stored here and then fails
            ' the check below.
            If P_ID >= 0 Then Me.Punkt_ID = P_ID

            If Me.Punkt_ID > 0 Then
                ' When no access object is passed, the global one is used, so a caller can route
                ' the save through a different connection.
                If SQL_Datenbankzugriff Is Nothing Then SQL_Datenbankzugriff = Globale_Objekte.SQL_Datenbankzugriff
                Me.ID = SQL_Datenbankzugriff.setHöhe(Me, Punkt_ID, ID_aktualisieren)
                ' A non-positive ID from setHöhe counts as failure only when ID_aktualisieren is
                ' True. Otherwise whatever setHöhe returned is kept in ID and the method reports
                ' success.
                If ID_aktualisieren AndAlso Me.ID <= 0 Then
                    Messagebox_mit_Standardbuttons_anzeigen("Höhe konnte nicht gespeichert werden!" & Environment.NewLine & "ID <= 0", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                    Return False
                End If
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Höhe konnte nicht gespeichert werden!" & Environment.NewLine & "Punkt_ID <= 0", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                Return False
            End If
        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Höhe konnte nicht gespeichert werden!" & Environment.NewLine & "Fehler: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
            Return False
        End Try

        Return True
    End Function

    Public Function Löschen() As Boolean
        Try
            ' Deletes by the stored ID without checking it first; only an exception from
            ' deleteHöhe makes the method return False.
            Globale_Objekte.SQL_Datenbankzugriff.deleteHöhe(Me.ID)
        Catch ex As Exception
            Messagebox_mit_Standardbuttons_anzeigen("Höhe konnte nicht gelöscht werden!" & Environment.NewLine & "Fehler: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
            Return False
        End Try
        Return True
    End Function

#End Region

End Class

Public NotInheritable Class Höhenstatus

#Region "Deklarationen"

    Public ID As Integer
    Public Bezeichner As String = ""
    Public HST As String = ""
    Public Undulationstabelle As String = ""

#End Region

End Class
