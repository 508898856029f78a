' Imports a point file named by the first command-line argument into a new project database in
' DatenPfad that takes the file's base name. The import is refused when a file with
' TempDateiendung lies beside that database; otherwise any existing database is deleted first.
' Screen scaling factors are set against a 240×320 baseline. A borderless form holding the wait
' control is then centred and passed, with both paths, to Import_neues_Projekt.Importiere. Every
' path past the argument checks ends at the label that restores the default cursor.
Imports GEO_mobile

Module Main

    Sub Main(ByVal args() As String)

#If DEBUG Then
        If Diagnostics.Debugger.IsAttached Then
            ' Under the debugger the real arguments are replaced; ReDim gives two slots, and only
            ' the first is read below.
            ReDim args(1)
            args(0) = IO.Path.Combine(ImportPfad, "Hof.pkt")
        End If
#End If

        If args.Length = 0 Then Return 'beendet sich das kleine Helferlein sofort wieder ohne zu importieren
        Dim Ladefile As String = args(0)
        If Not IO.File.Exists(Ladefile) Then Return 'beendet sich das kleine Helferlein sofort wieder ohne zu importieren
        Dim _Ladefile As New IO.FileInfo(Ladefile)

        ' Example: "Hof.pkt" has extension ".pkt", so 7−4=3 characters give "Hof" and the target
        ' becomes DatenPfad\Hof.db.
        Dim neuesProjekt As String = System.IO.Path.Combine(DatenPfad, _Ladefile.Name.Substring(0, _Ladefile.Name.Length - _Ladefile.Extension.Length) + ".db")
        Initialisiere_Resco_Messagebox()

        Dim CheckTempfile As String
        ' The last dot in the full path is the one before "db", so the temp-file check uses the
        ' same base name.
        Dim FileIndex As Int32 = neuesProjekt.LastIndexOf(".")
        CheckTempfile = neuesProjekt.Substring(0, FileIndex) + Globale_Objekte.TempDateiendung

        If IO.File.Exists(CheckTempfile) Then
            Messagebox_mit_Standardbuttons_anzeigen( _
              "Entweder ist das Projekt gerade geöffnet oder es liegt noch eine Sicherungsdatei vor." + Environment.NewLine + Environment.NewLine + "Die Neuanlage wird sicherheitshalber abgebrochen." + Environment.NewLine + Environment.NewLine + "=> um den Import zu erzwingen, löschen Sie ggf. die Datei '" + CheckTempfile + "'", _
              MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            If System.IO.File.Exists(neuesProjekt) Then 'vorhandene Datei mittels Dateisystem löschen (ist oft schneller als durch die Import-DLLs)
                Try
                    NorbeTia.Basis.Funktionen.RemoveWriteProtection(neuesProjekt)
                    System.IO.File.Delete(neuesProjekt)
                Catch ex As Exception
                    Fehlerdialog(ex, "Das vorhandene Projekt '" + neuesProjekt + "' konnte nicht gelöscht werden!" + Environment.NewLine + "Die Neuanlage des Projektes wird abgebrochen.")
                    ' Skips the import but still reaches ende so the cursor is reset.
                    GoTo ende
                End Try
            End If

            Skalierung_prüfe_auf_Windows_Mobile_65()

            ' Example: a 480×640 portrait screen gives factors of 2 and 2.
            If ist_Hochformat_Bildschirm() Then
                Skalierungsfaktor_X = Bildschirm_width() / 240
                Skalierungsfaktor_Y = Bildschirm_height() / 320
            Else
                Skalierungsfaktor_X = Bildschirm_width() / 320
                Skalierungsfaktor_Y = Bildschirm_height() / 240
            End If

            Cursor_Waitcursor()

            Dim wartesteuerung As New ctrlBitteWarten()
            Using form As New Form
                form.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                form.Size = wartesteuerung.Size
                form.Location = New Point(CInt(Bildschirm_width() / 2 - form.Width / 2), CInt(Bildschirm_height() / 2 - form.Height / 2))
                form.Show()
                Try
                    Dim Import As New GEO_mobile.Import_neues_Projekt()

                    Import.Importiere(Ladefile, form, wartesteuerung, neuesProjekt)

                    Import = Nothing
                Catch ex As Exception
                    Fehlerdialog(ex, "Fehler beim Import der Datei '" + Ladefile + "'!")
                End Try
                ' Runs whether or not the import failed, before Using disposes the form.
                form.Close()
            End Using
        End If
ende:
        Cursor_Default()
    End Sub

End Module
