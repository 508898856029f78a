' Holds process-wide shared state: the values of the last measurement, a prism-search cancel flag,
' and the interface objects. The serial and Bluetooth interfaces are created when the class is
' first used and are declared WithEvents so that handlers can attach. The TCP/IP, radio and
' long-range Bluetooth interfaces are created on their first property read and reused after that.
Option Strict On
Public Class Globale_Objekte

  ''' <summary>
  ''' These start at their type's minimum value or empty until assigned.
  ''' </summary>
  Public Shared Tachymeter_letzte_Messung_Prismenkonstante As Double = Double.MinValue
  Public Shared Tachymeter_letzte_Messung_PPM As Double = Double.MinValue
  Public Shared Tachymeter_letzte_Messung_Datum As Date = Date.MinValue
  Public Shared Tachymeter_letzte_Messung_Prismenname As String = String.Empty

  Public Shared Tachymeter_Prismensuche_abbrechen As Boolean


#Region "GLOBALE OBJEKTE"

  Public Shared WithEvents Schnittstelle_Seriell As New NorbeTia.Schnittstellen.Schnittstelle_Seriell
  Public Shared WithEvents Schnittstelle_Bluetooth As New NorbeTia.Schnittstellen.Schnittstelle_Bluetooth


  Private Shared _Schnittstelle_TCP_IP As NorbeTia.Schnittstellen.Schnittstelle_TCP_IP = Nothing
  Public Shared ReadOnly Property Schnittstelle_TCP_IP() As NorbeTia.Schnittstellen.Schnittstelle_TCP_IP
    Get
      ' The first read creates the instance, and every later read returns that same object.
      If _Schnittstelle_TCP_IP Is Nothing Then
        _Schnittstelle_TCP_IP = New NorbeTia.Schnittstellen.Schnittstelle_TCP_IP
      End If
      Return _Schnittstelle_TCP_IP
    End Get
  End Property

  Private Shared _Schnittstelle_Funk As NorbeTia.Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15 = Nothing
  Public Shared ReadOnly Property Schnittstelle_Funk() As NorbeTia.Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15
    Get
      If _Schnittstelle_Funk Is Nothing Then
        _Schnittstelle_Funk = New NorbeTia.Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15
      End If
      Return _Schnittstelle_Funk
    End Get
  End Property

  Private Shared _Schnittstelle_ALRINOR_CTR16_Bluetooth As NorbeTia.Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth = Nothing
  Public Shared ReadOnly Property Schnittstelle_ALRINOR_LongRange_Bluetooth() As NorbeTia.Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth
    Get
      If _Schnittstelle_ALRINOR_CTR16_Bluetooth Is Nothing Then
        _Schnittstelle_ALRINOR_CTR16_Bluetooth = New NorbeTia.Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth
      End If
      Return _Schnittstelle_ALRINOR_CTR16_Bluetooth
    End Get
  End Property


#End Region


End Class
