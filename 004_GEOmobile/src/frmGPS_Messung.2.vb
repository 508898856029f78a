Imports MideVo_Controls
Imports Resco.Controls
Imports DetailView_MideVo

Imports VB = Microsoft.VisualBasic

Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen

Imports InTheHand.Net.Sockets
Imports InTheHand.Net
Imports System.Threading

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

End Class
