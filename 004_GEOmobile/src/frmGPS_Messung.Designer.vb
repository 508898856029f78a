Imports InTheHand.Net
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports Resco.Controls.OutlookControls
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    Dim _Daten_aus_Datei_StreamReader As Global.System.IO.StreamReader
    Dim _Daten_Log_Modus_FileStream As Global.System.IO.FileStream
    Dim _Daten_Log_Modus_StreamWriter As Global.System.IO.StreamWriter

    Private _ImgLibelle As System.Drawing.Bitmap

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing Then

            'Alle Streams schließen und disposen
            If Not _Daten_aus_Datei_StreamReader Is Nothing Then
                _Daten_aus_Datei_StreamReader.Dispose()
            End If
            If Not _Daten_Log_Modus_StreamWriter Is Nothing Then
                _Daten_Log_Modus_StreamWriter.Dispose()
            End If
            If Not _Daten_Log_Modus_FileStream Is Nothing Then
                _Daten_Log_Modus_FileStream.Dispose()
            End If
            If Not _ImgLibelle Is Nothing Then
                _ImgLibelle.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

End Class
