' Variant of the internal receiver that only allows the NTRIP connection to be configured; its
' correction-data flag still returns False, as in the base class.
Option Explicit On
Option Infer Off

Imports ALRINOR.Zeno
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports System.IO.Ports

Public Class GPS_internes_Modul_mit_RTK
    Inherits GPS_internes_Modul

    Protected Overrides ReadOnly Property mit_Korrekturdaten As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property NTRIP_Verbindung_konfigurierbar As Boolean
        Get
            Return True
        End Get
    End Property

End Class
