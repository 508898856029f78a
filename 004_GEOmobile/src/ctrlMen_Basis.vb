''' <summary>
''' Abstract base for menu user controls, where each subclass adds items, draws the main item,
''' switches menus and reports the selection, while the base defines the item tree and raises the
''' selection event.
''' </summary>
Public MustInherit Class ctrlMenüBasis

    Inherits System.Windows.Forms.UserControl

#Region "Eigenschaften / Klassen"

    Public Class MenüPunkt

        Public Bezeichnung As String


        ''' <summary>
        ''' Starts empty for every item, so an item without submenu items has a list with zero
        ''' entries rather than Nothing.
        ''' </summary>
        Public Untermenüpunkte As New List(Of MenüPunkt)

        Public Index As Integer
        Public Index_Obermenüpunkt As Integer

    End Class

#End Region

#Region "Funktionen / Public"

    Public MustOverride Function Gewählter_Menüpunkt() As MenüPunkt

    Public MustOverride Sub Menü_wechseln(ByVal weiterspringen As Boolean)

    Public MustOverride Sub Zeichne_Hauptmenüpunkt()

    Public MustOverride Sub Neuer_Menüpunkt(ByVal Bezeichnung As String, ByVal ParamArray Untermenüpunkte As String())


#End Region

#Region "Ereignisse"

    Event Menüpunkt_gewählt(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "Funktionen / Protected"

    Protected Sub Menüpunkt_gewählt_auslösen()
        ' Sender and arguments are both Nothing, so handlers must call Gewählter_Menüpunkt to
        ' learn which item was chosen.
        RaiseEvent Menüpunkt_gewählt(Nothing, Nothing)
    End Sub

#End Region

End Class
