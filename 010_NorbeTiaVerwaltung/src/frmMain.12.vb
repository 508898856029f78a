' Defines helper types nested in the main form: a default-value record with custom XML
' serialization, plain data holders for a height status and a line style, an argument bundle for
' copying a file to a device, a button that forwards its click, and a bordered numeric spinner.
' StandardWert stores its values as attributes of a single XML element, writing and reading the
' same eight attribute names. It reports any failure through the main form's Fehlermeldung instead
' of throwing. StandardWert and Update_Button both reach the main form through the default
' instance My.Forms.frmMain.
Imports System
Imports System.IO
Imports System.IO.Compression

Imports OpenNETCF.Desktop.Communication

Imports Janus.Windows.UI.Dock
Imports Janus.Windows.UI.Tab
Imports Janus.Windows.GridEX

Imports Nini.Config

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variablendeklaration"

#Region "Array mit Standardwerte"
    Partial Public Class StandardWert
        Implements System.Xml.Serialization.IXmlSerializable

#Region "Properties"

#Region "Property Fehlergrenze_Text von Class StandardWerte"
        ''' <summary>
        ''' Maps the stored Fehlergrenze back to the matching item in colFehlergrenzeCombo. The
        ''' comparison ignores case and surrounding spaces, so a stored " nrw ab 1996 " returns the
        ''' item text exactly as listed. A Fehlergrenze of Nothing is compared as an empty string.
        ''' The setter stores the value directly, without checking it against the combo items.
        ''' </summary>
        Property Fehlergrenze_Text() As String
            Get
                'Die Bezeichnung für die Fehlergrenze kommt aus der Combobox-Auswahl.
                'Diese Bezeichnung wird als Fehlergrenze gespeichert! 
                'Also hier das Gegenstück dazu, den Bezeichner in der Combobox suchen und zurückgeben.

                Dim Gesuchte_Fehlergrenze As String = If(Fehlergrenze, String.Empty).ToLower.Trim()

                For i As Integer = 0 To colFehlergrenzeCombo.Items.Count - 1
                    If colFehlergrenzeCombo.Items(i).ToString.ToLower.Trim() = Gesuchte_Fehlergrenze Then
                        Return CStr(colFehlergrenzeCombo.Items(i))
                    End If
                Next

                ' This fixed label is returned when no item matches, including when the combo is
                ' empty. The stored Fehlergrenze itself is left unchanged.
                Return "NRW ab 1996"
            End Get
            Set(ByVal Value As String)
                Fehlergrenze = Value
            End Set
        End Property
#End Region

#End Region

        ''' <summary>
        ''' Returns Nothing, so no schema is provided for this type.
        ''' </summary>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

#Region "Lesen + Schreiben der XML-Datei"
        ''' <summary>
        ''' Reads the eight attributes of the current element. GetAttribute yields Nothing for a
        ''' missing attribute, so an absent attribute overwrites its field with Nothing.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

            Try

                Me.FlächenMGH = reader.GetAttribute("FlächenMGH")
                Me.FlächenMRW = reader.GetAttribute("FlächenMRW")
                Me.KooStreckenMGH = reader.GetAttribute("KooStreckenMGH")
                Me.KooStreckenMRW = reader.GetAttribute("KooStreckenMRW")
                Me.Fehlergrenze = reader.GetAttribute("Fehlergrenze")
                Me.Abbildung = reader.GetAttribute("Abbildung")
                Me.LST = reader.GetAttribute("LST")
                Me.Wert = reader.GetAttribute("Wert")

                ' Moves the reader off this element so the caller continues after it. This matches
                ' the empty element that WriteXml produces, since only attributes are written.
                reader.Read()
            Catch ex As Exception
                ' The error is reported and swallowed, so fields assigned before the failure keep
                ' their new values.
                My.Forms.frmMain.Fehlermeldung(ex, "Fehler beim Auslesen einer XML-Datei!")
            End Try

        End Sub
        ''' <summary>
        ''' Writes the same attribute names that ReadXml expects. The enclosing start and end
        ''' element are written by the serializer that calls this method.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

            Try

                writer.WriteAttributeString("FlächenMGH", Me.FlächenMGH)
                writer.WriteAttributeString("FlächenMRW", Me.FlächenMRW)
                writer.WriteAttributeString("KooStreckenMGH", Me.KooStreckenMGH)
                writer.WriteAttributeString("KooStreckenMRW", Me.KooStreckenMRW)
                writer.WriteAttributeString("Fehlergrenze", Me.Fehlergrenze)
                writer.WriteAttributeString("Abbildung", Me.Abbildung)
                writer.WriteAttributeString("LST", Me.LST)
                writer.WriteAttributeString("Wert", Me.Wert)

            Catch ex As Exception
                ' The error is reported and swallowed, so the element may end up with only some of
                ' its attributes.
                My.Forms.frmMain.Fehlermeldung(ex, "Fehler beim Schreiben einer XML-Datei!")
            End Try

        End Sub
#End Region

    End Class
#End Region

#Region "Klasse Höhenstatus"
    ''' <summary>
    ''' Holds a height status value, its Bezeichner and an Undulationstabelle name. All three start
    ''' as empty strings rather than Nothing.
    ''' </summary>
    Public Class Höhenstatus
        Private _Wert As String = String.Empty
        Property Wert As String
            Get
                Return _Wert
            End Get
            Set(ByVal Value As String)
                _Wert = Value
            End Set
        End Property
        Private _Bezeichner As String = String.Empty
        Property Bezeichner As String
            Get
                Return _Bezeichner
            End Get
            Set(ByVal Value As String)
                _Bezeichner = Value
            End Set
        End Property
        Private _Undulationstabelle As String = String.Empty
        Property Undulationstabelle As String
            Get
                Return _Undulationstabelle
            End Get
            Set(ByVal Value As String)
                _Undulationstabelle = Value
            End Set
        End Property

    End Class
#End Region

#Region "Klasse Linienart_G8L"
    ''' <summary>
    ''' Describes a line style by name, width, dash style, colour and Ebene. NorbeTia_sichtbar
    ''' defaults to True, and Breite defaults to 0.
    ''' </summary>
    Public Class Linienart_G8L
        Private _Name As String = String.Empty
        Property Name As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property
        Private _Breite As Integer
        Property Breite As Integer
            Get
                Return _Breite
            End Get
            Set(ByVal Value As Integer)
                _Breite = Value
            End Set
        End Property
        Private _DashStyle As String = String.Empty
        Property DashStyle As String
            Get
                Return _DashStyle
            End Get
            Set(ByVal Value As String)
                _DashStyle = Value
            End Set
        End Property
        Private _Farbe As Color
        Property Farbe As Color
            Get
                Return _Farbe
            End Get
            Set(ByVal Value As Color)
                _Farbe = Value
            End Set
        End Property
        Private _Ebene As String = String.Empty
        Property Ebene As String
            Get
                Return _Ebene
            End Get
            Set(ByVal Value As String)
                _Ebene = Value
            End Set
        End Property
        Private _NorbeTia_sichtbar As Boolean = True
        Property NorbeTia_sichtbar As Boolean
            Get
                Return _NorbeTia_sichtbar
            End Get
            Set(ByVal Value As Boolean)
                _NorbeTia_sichtbar = Value
            End Set
        End Property
        ''' <summary>
        ''' Lets lists and combo boxes display the line style by its Name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
    End Class
#End Region

#Region "Dateien kopieren_Klasse"

    ''' <summary>
    ''' Groups the source file, the target file name on the device, the overwrite flag and the
    ''' RAPI_Wrapper connection into one object, so they can be passed as a single argument.
    ''' </summary>
    Private Class Thread_Device_Datei_kopieren_Daten
        Public DI As System.IO.FileInfo
        Public DeviceDateiname As String
        Public Überschreiben As Boolean
        Public Device As RAPI_Wrapper
    End Class

#End Region

#Region "Klasse Update_Button"
    Private Class Update_Button
        Inherits System.Windows.Forms.Button

#Region "Button_Click"
        ''' <summary>
        ''' Passes the button's Tag to the main form's UpdateButton_Click as an integer. The Tag
        ''' must hold a number or a numeric string, because a non-numeric Tag makes CInt throw.
        ''' </summary>
        Public Sub Button_Click() Handles Me.Click
            My.Forms.frmMain.UpdateButton_Click(CInt(Me.Tag))
        End Sub
#End Region

    End Class
#End Region

#Region "Klasse NumericUpDown mit Rechteck"
    Public Class NumericUpDownPELVOMEX
        Inherits System.Windows.Forms.NumericUpDown

#Region "OnPaint"
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            ' Draws the border after the base painting so it sits on top. Width - 1 and Height - 1
            ' keep the right and bottom edges inside the control: a 100x20 control gets a frame
            ' from (0,0) to (99,19).
            e.Graphics.DrawRectangle(System.Drawing.Pens.Black, 0, 0, Width - 1, Height - 1)
        End Sub
#End Region

    End Class
#End Region

#End Region

End Class
