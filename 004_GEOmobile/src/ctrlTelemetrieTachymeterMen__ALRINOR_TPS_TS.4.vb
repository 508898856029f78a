' Handles atmospheric correction and camera snapshots for this total station control. Temperature
' and pressure are read from or written to Tachymetertreiber, and the PPM display is then
' refreshed through PPM_aktualisieren. A snapshot is taken on the instrument, transferred as a
' JPEG into ProgrammPfad and loaded into picKamera, with the control disabled for the whole round
' trip.
Imports Resco.Controls.DetailView
Imports NorbeTia.Tachymeter
Imports NorbeTia.Tachymeter.Parameter
Imports System.IO

Partial Public Class ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS
    Inherits System.Windows.Forms.UserControl

    Private Sub Temperatur_und_Luftdruck_abfragen()
        Dim Temperatur, Luftdruck As Double
        ' When GetAtmCorr returns False, the fields keep their previous values, but PPM is still
        ' refreshed. CInt rounds half to even, so 20.5 °C shows as 20.
        If Tachymetertreiber.GetAtmCorr(Temperatur, Luftdruck) Then
            Me.txtTemperatur.Value = CInt(Temperatur)
            Me.txtLuftdruck.Value = CInt(Luftdruck)
        End If
        PPM_aktualisieren()
    End Sub

    Private Sub Temperatur_und_Luftdruck_setzen(Optional PPM_Anzeige_aktualisieren As Boolean = True)
        Tachymetertreiber.SetAtmCorr(Me.txtTemperatur.Value, Me.txtLuftdruck.Value)
        If PPM_Anzeige_aktualisieren Then
            ' With at least two prisms, another entry is sent first (index 1 when 0 is selected,
            ' otherwise 0), and then the selected one. This way the driver receives the selected
            ' prism after a change. A failure of the first call is ignored.
            If _Prismen.Count > 1 Then
                Try
                    If Me.cmbPrisma.SelectedIndex = 0 Then
                        Tachymetertreiber.wähle_Prisma(_Prismen(1))
                    Else
                        Tachymetertreiber.wähle_Prisma(_Prismen(0))
                    End If
                Catch ex As Exception
                End Try
                Tachymetertreiber.wähle_Prisma(_Prismen(Me.cmbPrisma.SelectedIndex))
            End If
            PPM_aktualisieren()
        End If
    End Sub

    Private Sub cmdFoto_Clicked(sender As Object, e As ItemEventArgs) Handles cmdFoto.Clicked
        Kamera_Foto_aktualisieren()
    End Sub

    Private Sub Kamera_Foto_aktualisieren()
        _zuletzt_selektiertes_Item = Nothing
        Ctrl_Enabled(False, "Kamerabild wird aktualisiert...")
        Dim StoppUhrCam1 As New Stopwatch
        Dim StoppUhrCam2 As New Stopwatch
        Try
            Dim Tachymeter As Alrinor_TPS_TS_RadioHandle = Tachymetertreiber
            If Not _Kamerafoto Is Nothing Then _Kamerafoto.Dispose() : _Kamerafoto = Nothing
            Me.picKamera.BackColor = Color.Black
            Me.picKamera.Image = Nothing
            Me.picKamera.Invalidate()
            Me.picKamera.BringToFront()
            ' Deleting earlier temporary images lets the check below find exactly one file. If the
            ' transfer leaves no file or several files, picKamera stays blank.
            For Each _file As String In IO.Directory.GetFiles(ProgrammPfad, "NorbeTia_TMP_Kamera*.jpg")
                IO.File.Delete(_file)
            Next
            StoppUhrCam1.Start()
            Dim Foto_erstellt As Boolean = Tachymeter.Foto_erstellen("NorbeTia_TMP_Kamera", Alrinor_TPS_TS_kompatibel.eCamResolution.CAM_RES_320x240, Alrinor_TPS_TS_kompatibel.eCamCompression.CAM_COMP_JPEG, Alrinor_TPS_TS_kompatibel.eJPEGQuality.CAM_JPEG_COMPR_STANDARD, True)
            StoppUhrCam1.Stop()
            If Foto_erstellt Then
                StoppUhrCam2.Start()
                Tachymeter.Fotos_übertragen(ProgrammPfad, "NorbeTia_TMP_Kamera")
                StoppUhrCam2.Stop()
                Dim _files() As String = System.IO.Directory.GetFiles(ProgrammPfad, "NorbeTia_TMP_Kamera*.jpg")
                If _files.Length = 1 Then _Kamerafoto = New Bitmap(_files(0))
                Me.picKamera.Image = _Kamerafoto
                Me.picKamera.Invalidate()
            End If
            Tachymeter = Nothing
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Aktualisieren der Kamera!")
        End Try
        ' This runs after the catch as well, so the control is re-enabled even when the snapshot
        ' fails.
        Ctrl_Enabled(True, "Bereit")
    End Sub

End Class
