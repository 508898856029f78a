''' <summary>
''' Holds program-wide shared state: the active antenna and the internet and RTK profiles, plus two
''' lazily computed paths. ProgrammPfad is the directory of the executing assembly. ParameterPfad is
''' its "Parameter\" subfolder and builds on ProgrammPfad. Each path is computed once and then
''' served from its private cache field.
''' </summary>
Public Class Globale_Objekte

    Public Shared GPS_Antenne As GPS_Antenne_Basis = Nothing
    Public Shared GPS_Internetprofil As Internetprofil = Nothing
    Public Shared GPS_RTK_Profil As RTK_Profil = Nothing

    Public Shared ReadOnly Property ProgrammPfad() As String
        Get
            If _ProgrammPfad_CACHE Is Nothing Then

                Dim Pfad As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

                _ProgrammPfad_CACHE = Pfad
                Return Pfad
            Else
                Return _ProgrammPfad_CACHE
            End If
        End Get
    End Property

    Public Shared ReadOnly Property ParameterPfad() As String
        Get
            If _ParameterPfad_CACHE Is Nothing Then

                Dim Pfad As String = System.IO.Path.Combine(ProgrammPfad, "Parameter\")

                ' The folder is created on first access, so callers can write into ParameterPfad
                ' without checking that it exists.
                If Not System.IO.Directory.Exists(Pfad) Then System.IO.Directory.CreateDirectory(Pfad)

                _ParameterPfad_CACHE = Pfad
                Return Pfad
            Else
                Return _ParameterPfad_CACHE
            End If
        End Get
    End Property

    ''' <summary>
    ''' Antennendummy ist für alle GPS Klassen der NorbeTia verfügbar
    ''' </summary>
    Public Shared Antennendummy_Datei As String = String.Empty

#Region "Private Variables used by the Caching Properties above"
    Private Shared _ProgrammPfad_CACHE As String
    Private Shared _ParameterPfad_CACHE As String
#End Region
End Class
