Imports System.Math
Imports NorbeTia.Tachymeter
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports System.IO.Ports

Imports NorbeTia.GPS

Imports InTheHand.Net
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Ports


Imports Resco.Controls.CommonControls
Imports Resco.Controls.DetailView
Imports System.Drawing.Drawing2D

Imports System.Data.SQLite

Imports System.Globalization.CultureInfo

Partial Public Class frmPolarpunktberechnung
  Inherits MideVo_Controls.Form

#Region "items Seite 1"

#End Region

#Region "Items Zweite Seite -Vorauswertung der Polarpunktberechnung"

#End Region


#Region "Sonstige"
#End Region

End Class
