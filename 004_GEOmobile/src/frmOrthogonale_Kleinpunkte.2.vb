' Mirrors two form properties into the UI: the current new-point position goes into a button
' caption, and the save switch goes into title-bar images with a beep.
Imports MideVo_Controls.TextBox_MideVo
Imports MideVo_Controls.ComboBox_MideVo

Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form


    '--- Variablen/Konstanten ---------------------------------------------------------------------------------------

    Private Property Position_aktuell As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(ByVal value As Integer)
            _Position_aktuell = value
            ' The stored position is zero-based and the caption is one-based, so position 0 with 3
            ' new points passes 1 and 3 to the caption helper.
            cmdNeupunktposition.Text = Funktionen.Neupunktposition_Buttontext(value + 1, _Neupunkte.Count)
        End Set
    End Property

    Private Property Speichern_aktiv As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(ByVal value As Boolean)
            _Speichern_aktiv = value

            ' The disk images are reset on every assignment, and only the second picture of each
            ' pair shows yes or no.
            ItemPicture_Speichern1.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern11.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern21.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk

            If _Speichern_aktiv = True Then

                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern22.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
            Else

                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern22.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
            End If

            ' Beeps only while the form is visible and after an earlier assignment, so the first
            ' assignment stays silent even if it is made while hidden.
            If Me.Visible = True Then
                If _Speichern_Status_initialisiert Then
                    Beep()
                End If
            End If
            _Speichern_Status_initialisiert = True

            ' Redraw the detail view so the swapped images appear.
            DetailView1.Refresh()
        End Set
    End Property
End Class
