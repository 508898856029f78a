' Keeps a save on/off flag for the form and mirrors it into two pairs of title-bar pictures, a
' disk icon plus a yes/no icon, then redraws the detail view.
Imports GEO_mobile.Formeln.Basis

Partial Public Class frmBogenberechnung
    Inherits MideVo_Controls.Form

    Private Property Speichern_aktiv As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(value As Boolean)
            _Speichern_aktiv = value

            ItemPicture_Speichern1.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern11.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk

            If _Speichern_aktiv Then
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
            Else
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
            End If

            ' Beeps on every assignment after the first while the form is visible, so setting the
            ' initial state stays silent.
            If Visible AndAlso _Speichern_Status_initialisiert Then Beep()
            _Speichern_Status_initialisiert = True

            DetailView1.Refresh()
        End Set
    End Property

End Class
