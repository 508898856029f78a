' Defines Import_Daten, a field-only record nested in Datenaustausch that groups a point number,
' Y/X/Z coordinates, text attributes and optional line, label and area objects.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports Nini
#If Not CF Then
Imports System.Data.OleDb 'für MDB (Access)-Zugriff (.Net Framework 4)
#End If
Imports NorbeTia.Formeln
Imports NorbeTia.Textanpassung
Imports NorbeTia.Platforminfo

Partial Public NotInheritable Class Datenaustausch

    Public Class Import_Daten
        Public PNR As String = ""
        ''' <summary>
        ''' Unassigned coordinates stay 0, which this class cannot tell apart from a real zero.
        ''' </summary>
        Public Y As Double
        Public X As Double
        Public Z As Double
        Public LST As String = ""
        Public HST As String = ""
        Public SY As String = ""
        Public OA As String = ""
        Public ABM As String = ""
        Public GST As String = ""
        Public KST As String = ""
        Public DES As String = ""
        Public Linie As Linie_aus_Datenbank
        Public Beschriftung As Beschriftung_aus_Datenbank
        Public Fläche As Fläche_aus_Datenbank
        ''' <summary>
        ''' Unlike the text fields above, these start as Nothing rather than an empty string.
        ''' </summary>
        Public Parametername As String = Nothing
        Public Parameterwert As String = Nothing
    End Class
 

    Partial Public Class Geo8

    End Class
End Class
