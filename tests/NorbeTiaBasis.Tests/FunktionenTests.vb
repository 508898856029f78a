Imports System.IO
Imports System.Windows.Forms
Imports NorbeTia.Basis
Imports Xunit

' Funktionen raises shared events: tests that attach handlers run one after another.
<Collection("Funktionen-Events")>
Public Class FunktionenTests

    Private Shared _AntwortMessagebox As MsgBoxResult
    Private Shared _Logeinträge As New List(Of String)

    Private Shared Sub Messagebox_beantworten(text As String, buttons As MessageBoxButtons, defaultButton As MessageBoxDefaultButton,
                                             icon As MessageBoxIcon, cancel As MessageBoxDefaultButton, ByRef ret As MsgBoxResult)
        ret = _AntwortMessagebox
    End Sub

    Private Shared Sub Fehlerlog_merken(ex As Exception, InfoText As String, angezeigt As Boolean)
        _Logeinträge.Add(InfoText)
    End Sub

    ' The dialog is raised as an event; the program's answer comes back to the caller.
    <Fact>
    Public Sub Messagebox_liefert_die_Antwort_des_Programms()
        AddHandler Funktionen.EventMessagebox, AddressOf Messagebox_beantworten
        Try
            _AntwortMessagebox = MsgBoxResult.Yes
            Assert.Equal(MsgBoxResult.Yes, Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Frage?", MessageBoxButtons.YesNo))
        Finally
            RemoveHandler Funktionen.EventMessagebox, AddressOf Messagebox_beantworten
        End Try
    End Sub

    ' Log lines are appended to the file; a failed deserialisation goes to the error log.
    <Fact>
    Public Sub Logdatei_und_Fehlerlog()
        Dim datei As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".log")
        Funktionen.Logdatei_Ausgabe(datei, "erste Zeile")
        Funktionen.Logdatei_Ausgabe(datei, New List(Of String) From {"zweite", Nothing, "dritte"})
        Assert.Equal(New String() {"erste Zeile", "zweite", "dritte"}, File.ReadAllLines(datei))
        File.Delete(datei)
        ' The date goes before the first line a process writes to a file, and only there.
        Funktionen.Logdatei_Ausgabe(datei, "a", Funktionen.eLogdatei_Datumsausgabe.Datum_einmalig_nur_bei_erstem_Aufruf)
        Funktionen.Logdatei_Ausgabe(datei, "b", Funktionen.eLogdatei_Datumsausgabe.Datum_einmalig_nur_bei_erstem_Aufruf)
        Dim zeilen As String() = File.ReadAllLines(datei)
        Assert.Matches("^\d\d\.\d\d\.\d{4} \d\d:\d\d:\d\d: a$", zeilen(0))
        Assert.Equal("b", zeilen(1))
        File.Delete(datei)

        AddHandler Funktionen.EventFehlerlogDateiSchreiben, AddressOf Fehlerlog_merken
        Try
            _Logeinträge.Clear()
            Dim ex As Exception = Nothing
            Assert.Null(Funktionen.DeSerialisiereObjekt_XML(GetType(List(Of String)), datei, True, ex))
            Assert.IsType(Of FileNotFoundException)(ex)
            Assert.Single(_Logeinträge)
        Finally
            RemoveHandler Funktionen.EventFehlerlogDateiSchreiben, AddressOf Fehlerlog_merken
        End Try
    End Sub

End Class

Public Class VermessungsmathematikTests

    ' Rounding keeps the decimal value (2.675 -> 2.68), half to even; away from zero on request.
    <Fact>
    Public Sub Runden()
        Assert.Equal(2.68, Funktionen.Runden(2.675, 2))
        Assert.Equal(2.0, Funktionen.Runden(2.5))
        Assert.Equal(3.0, Funktionen.RoundAwayFromZero(2.5))
        Assert.Equal(2.35, Funktionen.RoundAwayFromZero(2.345, 2))
        Assert.Equal(-2.35, Funktionen.RoundAwayFromZero(-2.345, 2))
        Assert.True(Double.IsNaN(Funktionen.RoundAwayFromZero(Double.NaN, 2)))
        Assert.True(Double.IsNaN(Funktionen.Runden(Double.NaN, 2)))
    End Sub

    ' Bearing in the fourth quadrant is brought into 0..2π; dY = 1, dX = -1 gives 150 gon.
    <Fact>
    Public Sub Richtungswinkel_und_Strecke()
        Dim S, R As Double
        Funktionen.Richtungswinkel(S, R, 0, 0, 1, -1)
        Assert.Equal(Math.Sqrt(2), S, 8)
        Assert.Equal(150.0, Funktionen.Bogenmaß_zu_Gradmaß(R), 6)
        Funktionen.Richtungswinkel(S, R, 0, 0, -1, 1)
        Assert.Equal(350.0, Funktionen.Bogenmaß_zu_Gradmaß(R), 6)
        Assert.Equal(5.0, Funktionen.Strecke(0, 0, 3, 4))
        Assert.Equal(2.5, Funktionen.Strecke(0, 0, 3, 4, 2))
    End Sub

    ' A linear eccentricity of 1 m on a horizontal sight (zenith 100 gon) lengthens the distance by 1 m.
    <Fact>
    Public Sub Exzentrizität_linear()
        Dim s As Double = 10, z As Double = Math.PI / 2
        Funktionen.ExzAusLin(1, s, z)
        Assert.Equal(11.0, s, 9)
        Assert.Equal(Math.PI / 2, z, 9)
    End Sub

End Class

Public Class HilfsfunktionenTests

    ' Hex strings, lists, compression, CRC and file names.
    <Fact>
    Public Sub Hexstring_in_Bytes()
        Assert.Equal(New Byte() {26, 43}, Funktionen.ConvertHexStringToByteArray("0x1A 0x2B"))
        Assert.Throws(Of ArgumentException)(Function() Funktionen.ConvertHexStringToByteArray("ABC"))
    End Sub

    <Fact>
    Public Sub Listen_und_Strings()
        Assert.Equal(New List(Of String) From {"a", "", "b"}, Funktionen.String_zu_Generic_List("a, ,b"))
        Assert.Equal(New List(Of String) From {"a", "b"}, Funktionen.String_zu_Generic_List("a;; b;;", ";;"))
        Assert.Equal("1.5, NaN", Funktionen.Generic_List_zu_String(New List(Of Double) From {1.5, Double.NaN}))
    End Sub

    <Fact>
    Public Sub Komprimierung_und_CRC32()
        Dim daten As Byte() = Text.Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(daten, Funktionen.Decompress(Funktionen.Compress(daten)))
        ' Without initial and final inversion the standard check value CBF43926 is not reached:
        ' the table-driven CRC of "123456789" from 0 is 0x2DFD2D88.
        Assert.Equal(&H2DFD2D88UI, CRC32.CalculateBlockCRC32(daten))
    End Sub

    <Fact>
    Public Sub XML_Serialisierung_hin_und_zurück()
        Dim datei As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Assert.True(Funktionen.SerialisiereObjekt_XML(New List(Of String) From {"P1", "P2"}, datei))
        Assert.Equal(New List(Of String) From {"P1", "P2"}, Funktionen.DeSerialisiereObjekt_XML(GetType(List(Of String)), datei))
        File.Delete(datei)
    End Sub

End Class
