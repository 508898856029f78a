' Adds to frmParameter a read-only property that hands other code its list of Lagestatus objects.
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Collections.Generic
Imports System.Runtime.InteropServices.Marshal
Imports MideVo_Controls
Imports NorbeTia
Imports NorbeTia.Basis
Imports NorbeTia.Formeln
Imports Resco
Partial Public Class frmParameter
    Inherits MideVo_Controls.Form
#Region "Felder und Member"
  'Controls
#End Region
#Region "Eigenschaften (Properties)"
    Public ReadOnly Property Lagestaten_aus_XML() As System.Collections.Generic.List(Of Lagestatus)
        Get
            ' Returns the field's own list reference, so callers cannot replace the list but can
            ' still add, remove or change its entries.
            Return _Lagestaten_aus_XML
        End Get
    End Property
#End Region
End Class
