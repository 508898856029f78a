Imports Microsoft.WindowsCE.Forms
Imports Resco.Controls.OutlookControls
Imports Resco.Controls.CommonControls
Imports System.IO
Imports InTheHand.Net.Sockets
Imports InTheHand.Net
Imports NorbeTia.Schnittstellen

Partial Public Class frmMain
  Inherits MideVo_Controls.Form

#Region "Datenbank öffnen"
  ''' <summary>Sets the project file that Datenbank_Öffnen opens next.</summary>
  Public Sub Setze_Datenbanknamen(ByVal Dateiname As String)
    _Dateiname = Dateiname
  End Sub

  Public Function Datenbank_Öffnen() As Boolean
    If Not Debugger.IsAttached Then 'nicht im Debugmodus prüfen
      Dim MemoryStatus As New MemoryInfo.MEMORYSTATUS()
      ' Free virtual memory is given in bytes, so 6.5 MB is 6,815,744 bytes. The check is skipped
      ' while a debugger is attached.
      If MemoryInfo.GetMemoryStatus(MemoryStatus) AndAlso MemoryStatus.dwAvailVirtual / 1024 / 1024 <= 6.5 Then    'verfügbaren RAM zu gering?
        Select Case Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Nur noch wenig freier Speicher (RAM) verfügbar!" & Environment.NewLine & Environment.NewLine &
                                                                         "Möchten Sie NorbeTia nun neu starten lassen, um vor dem Öffnen des Projekts Speicher freizugeben? (empfohlen)",
                                                                       MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
          Case MsgBoxResult.Yes
            ' The flag is set before Close so it is already in effect while the form closes. The
            ' restart flag is set only after Close returns.
            Globale_Objekte.Beenden_ohne_Nachfrage = True
            Me.Close()
            Globale_Objekte.Neustart_nach_Beenden = True
            Return False
          ' "No" carries on opening despite low memory.
          Case MsgBoxResult.No
          Case MsgBoxResult.Cancel 'Abbruch
            Return False
        End Select
      End If
    End If
    ' Preset to success. Only the Catch resets it.
    Datenbank_Öffnen = True

    Using myfrmBitteWarten As New ctrlBitteWarten
      Try
        myfrmBitteWarten.Starten(Me, 4, "Bitte warten", "öffne Projekt...", False, False)
        Cursor_Waitcursor()
        'Hausaufgabe erledigt, jetzt kann die Datenbank geöffnet werden
        Globale_Objekte.Datenbank_Projekt_Pfad = _Dateiname

        ' The working copy sits next to the project file, e.g. "\SD\Bau12.db" gives
        ' "\SD\Bau12_tmp.db". A name without any dot makes Substring throw, which lands in the
        ' Catch below.
        Globale_Objekte.TempDateiname = _Dateiname.Substring(0, _Dateiname.LastIndexOf(".")) & Globale_Objekte.TempDateiendung
        If File.Exists(_Dateiname) Then
          'alle Sicherheitsabfragen wurden bestanden, also jetzt erst Temporärdatei anlegen
          'falls das Speicherkartenpasswort falsch eingegeben wurde, so führt das zu einer Exception und die Löschroutine "Catch" wird ausgeführt
          Global.NorbeTia.Basis.Funktionen.RemoveWriteProtection(_Dateiname)
          File.Copy(_Dateiname, Datenbank_Temporär_Pfad, True)
        End If
        myfrmBitteWarten.itmInfotext.Text = "initialisiere Datenbank..."
        myfrmBitteWarten.PerformStep(1)
        Globale_Objekte.SQL_Datenbank.Init_Datenbank(Datenbank_Temporär_Pfad, myfrmBitteWarten, Nothing, True)
        ' Any non-empty NorbeTia2 parameter means the file cannot be opened here. The user gets
        ' the message, then the throw ends the open through the silent "Version" path.
        If Not String.IsNullOrEmpty(Globale_Objekte.SQL_Datenbankzugriff.getParameter("NorbeTia2", "")) Then
          Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bei dem Projekt handelt es sich um eine NorbeTia2-Datenbank:" & Environment.NewLine & Environment.NewLine &
                                                             "Diese kann mit NorbeTia nicht geöffnet werden.",
                                                             MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
          Throw New NotSupportedException("Version")
        End If
        'Versionsdatum auslesen
        Dim strVersion As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Version_MIDEVO", "")
        ' With no stored version, no check runs and the stamp below is simply written. A malformed
        ' string makes New Version throw, which shows the general error dialog.
        If strVersion.Trim <> "" Then
          Dim Version As New Version(strVersion)
          If Debugger.IsAttached AndAlso Version <> System.Reflection.Assembly.GetExecutingAssembly().GetName().Version Then
            Hinweis_mit_Timeout_anzeigen("DEBUG-INFO: " & Environment.NewLine & "Projekt zuletzt verwendet mit Version " & strVersion, 4000, ctrlHinweis_mit_Timeout.Icon.Info, True, False)
          End If
          If Version > System.Reflection.Assembly.GetExecutingAssembly().GetName().Version Then 'Projektversion ist neuer als Softwareversion
            Dim AntwortVersionsCheck As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Projekt wurde bereits mit einer aktuelleren NorbeTia-Version bearbeitet!" & Environment.NewLine & Environment.NewLine &
                                                                                                          "Projektversion: " & strVersion & Environment.NewLine &
                                                                                                          "Programmversion: " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & Environment.NewLine & Environment.NewLine &
                                                                                                          "Es wird dringend empfohlen, zunächst ein Update durchzuführen." & Environment.NewLine & Environment.NewLine &
                                                                                                          "Trotzdem fortfahren?",
                                                                                                          MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            If AntwortVersionsCheck = MsgBoxResult.No Then
              Throw New NotSupportedException("Version")
            End If
          ElseIf Version < New Version(13, 1, 1, 1) Then 'Projektversion ist extrem alt
            Dim AntwortVersionsCheck As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Projekt wurde zuletzt mit einer sehr alten NorbeTia-Version verwendet!" & Environment.NewLine & Environment.NewLine &
                                                                                                          "Projektversion: " & strVersion & Environment.NewLine &
                                                                                                          "Programmversion: " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & Environment.NewLine & Environment.NewLine &
                                                                                                          "Unter Umständen können unerwartete Probleme auftreten." & Environment.NewLine & Environment.NewLine &
                                                                                                          "Trotzdem öffnen?",
                                                                                                          MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            If AntwortVersionsCheck = MsgBoxResult.No Then
              Throw New NotSupportedException("Version")
            End If
          End If
        End If
        ' This runs after all checks, so the stored version always becomes this program's version.
        ' That also happens when a newer project was opened with "Trotzdem fortfahren".
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Version_MIDEVO", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())

        myfrmBitteWarten.itmInfotext.Text = "lade Punkte..."

        myfrmBitteWarten.PerformStep(1)

        Dim DateiInfoTempDatei As New FileInfo(Globale_Objekte.TempDateiname)
        ' From here on TempDateiname holds only the file name, e.g. "Bau12_tmp.db".
        Globale_Objekte.TempDateiname = DateiInfoTempDatei.Name
        ' Strips the 7-character "_tmp.db" suffix added above, e.g. "Bau12_tmp.db" gives "Bau12".
        Globale_Objekte.Projektname = DateiInfoTempDatei.Name.Substring(0, DateiInfoTempDatei.Name.Length - Globale_Objekte.TempDateiendung.Length)

        Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
        Globale_Objekte.Linien_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getLinien(Nothing, False)
        Globale_Objekte.Beschriftungen_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getBeschriftungen(Nothing)
        Globale_Objekte.Flächen_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getFlächen(Nothing)
        Grafik_Flächen_initialisieren()

        ' Parameters are reset, and the parameter form disposed, before Aktualisiere_Projektinfo
        ' reads LST and HST from them.
        Globale_Objekte.Parameter.Reset()
        Form_Dispose_x86(Globale_Objekte.myfrmParameter)
        Aktualisiere_Projektinfo()

        ' Raised only after points, lines, labels, areas and parameters are all loaded.
        Globale_Objekte.Projekt_gewechselt_Event_auslösen()

        ' A project file that did not exist at the start is created here from the working copy, so
        ' it exists only after a fully successful load.
        If Not File.Exists(_Dateiname) Then
          File.Copy(Datenbank_Temporär_Pfad, _Dateiname, True)
        End If
      Catch ex As Exception
        ' "Version" marks a refusal the user has already seen in a message box, so no error dialog
        ' is shown. The text must match the three Throw statements exactly.
        If ex.Message <> "Version" Then
          Funktionen.Fehlerdialog(ex, "Fehler beim Öffnen der Datenbank '" & _Dateiname & "'!")
        End If
        ' Any failure, including a refusal, removes the working copy and forces an order number
        ' choice.
        Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
        Datenbank_Öffnen = False
        _Auftragsnummern_Wahl_Zwingen = True
      End Try
      ' The last progress step is only shown after a successful load.
      If Datenbank_Öffnen Then
        myfrmBitteWarten.PerformStep(1)
      End If
      myfrmBitteWarten.Stoppen()
    End Using
    ' Runs on failure as well, after the wait dialog has been disposed.
    GC_Release(100, 25)
    Cursor_Default()
  End Function
#End Region

  Private Sub Aktualisiere_Projektinfo()
    ItemPunktanzahl.Text = Globale_Objekte.Punkte.Count
    ItemProjektname.Text = Globale_Objekte.Projektname
    ItemLST.Text = Globale_Objekte.Parameter.LST
    ' "..." shows that optional LSTs exist besides the main one.
    If Globale_Objekte.Parameter.optionale_LSTs.Trim <> "" Then
      ItemLST.Text &= "..."
    End If
    ItemHST.Text = Globale_Objekte.Parameter.HST
    ' The portrait layout shows the same HST.
    ItemHST_Hochformat.Text = ItemHST.Text
    If Globale_Objekte.MeßstapelIndex > 0 Then
      Dim Berechnungsdateiname As String = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiname(Globale_Objekte.MeßstapelIndex)
      ' Names over 16 characters are cut to 13 plus "...", giving 16. With index 3 the label reads
      ' e.g. "Bau12 (.M03 "Vermessung_No...")". An empty name gives "Bau12 (.M03)".
      If Berechnungsdateiname.Length > 16 Then Berechnungsdateiname = Berechnungsdateiname.Substring(0, 13) & "..."
      With ItemProjektname
        .Text &= " (.M" & Globale_Objekte.MeßstapelIndex.ToString.PadLeft(2, "0"c) &
            If(Berechnungsdateiname = String.Empty, String.Empty, " """ & Berechnungsdateiname & """") & ")"
      End With
    End If
  End Sub

  ''' <summary>
  ''' Asks at most two questions: one after a new transfer of the current batch, one on the first
  ''' open of a new working day. Errors are only reported, so opening goes on.
  ''' </summary>
  Private Shared Sub Prüfe_Abfrage_neuer_Meßstapel()
    Try
      Dim boolNEUANFRAGE As Boolean = False
      Dim boolAktuellerMeßstapelFertig As Boolean = True
      '"Übertragungsdatum" = aktuelle(erster) Übertragung, d.h. wenn der Meßstapel zwischendurch bearbeitet wurde, so ist das egal, es geht nur um das Datum der ERSTEN Übertragung an GEO8
      Dim datum_Uebertragung As DateTime = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdatei_Übertragungsdatum(Globale_Objekte.MeßstapelIndex) 'zuerst mal prüfen, ob der aktuelle Meßstapel schon übertragen wurde. Darf offensichtlich nicht übertragen werden, bevor der Anwender den aktuellen Meßstapel schließt
      'falls es sich um eine NorbeTia 1.4-Datenbank handelt, so wird keine Meldung ausgegeben: Es könnte sein, dass die DB in der Testphase bereits bei GEO8 abgeliefert wurde und die Meldung daher überflüssig ist!
      If datum_Uebertragung <> DateTime.MinValue Then
        Dim datum_letzte_Abfrage As DateTime = Global.NorbeTia.Basis.Funktionen.DateFromString(Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datum_Uebertragungsdatumabfrage", ""))
        'prüfen, ob das Übertragungsdatum abgefragt wurde bzw. ob der Anwender überhaupt etwas an das Modul übertragen will (z.B. wegen Testübertragung)
        If datum_letzte_Abfrage < datum_Uebertragung Then
          If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Der aktuelle Meßstapel .M" & Globale_Objekte.MeßstapelIndex.ToString.PadLeft(2, "0"c) & " wurde bereits am " & datum_Uebertragung.ToString("dd.MM.yyyy") & " um " & datum_Uebertragung.ToString("HH:mm") & " Uhr zu GEO8 übertragen." & Environment.NewLine & Environment.NewLine &
                                                                          "Möchten Sie nun einen neuen Meßstapel anlegen bzw. in einen anderen Meßstapel wechseln?",
                                                                        MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then
            ' A "Yes" here skips the working-day question below.
            boolNEUANFRAGE = True : boolAktuellerMeßstapelFertig = False
          End If
          ' Stored whatever the answer was, so the question comes back only after a later
          ' transfer.
          Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datum_Uebertragungsdatumabfrage", datum_Uebertragung.ToString("dd.MM.yyyy HH:mm:ss"))
        End If
      End If

      'nur wenn der aktuelle Meßstapel nicht neu angefragt wurde, so wird geprüft, ob der letzte Bearbeitungstag weiter als 1 Tag zurückliegt
      If boolAktuellerMeßstapelFertig Then
        Dim datum_letzte_Abfrage As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datum_Messstapelabfrage", "") 'uhrzeit wird nicht benötigt
        ' Compares the date text only, so this check runs at most once per calendar day.
        If datum_letzte_Abfrage <> Now.ToString("dd.MM.yyyy") Then 'bei >= funktioniert vorhergehender Arbeitstag nicht (irgendein Bug in VB)
          Dim Datei_Projektdatenbank As New FileInfo(Globale_Objekte.Datenbank_Projekt_Pfad)
          If Datei_Projektdatenbank.LastWriteTime.Date <> Now.Date Then 'die Anfrageroutine für die ZÜ (First UpDate) und das eigene Dateidatum kann nicht mitgezählt werden!
            'wenn der Meßstapel vom selben Projekt ist:
            Dim letzter_Bearbeitungstag As DateTime
            ' The project file's time is the fallback. The working copy's time is used instead
            ' when it is not from today.
            letzter_Bearbeitungstag = Datei_Projektdatenbank.LastWriteTime 'schlechte Alternative, wenn Projekttemp nicht existiert
            Dim Datei_Projekttempdatenbank As New FileInfo(Globale_Objekte.Datenbank_Temporär_Pfad)
            If Datei_Projekttempdatenbank.LastWriteTime.Date <> Now.Date Then 'die Anfrageroutine für die ZÜ (First UpDate) und das eigene Dateidatum kann nicht mitgezählt werden!
              letzter_Bearbeitungstag = Datei_Projekttempdatenbank.LastWriteTime
            End If
            'aber: alte B-Dateien(transformierte B-Dateien) zählen als letzte Bearbeitung mit!
            Dim alle_Berechnungsdateiindizes As Collections.Generic.List(Of String) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes()
            ' With no batches at all, the flag stays True and the question is asked.
            If alle_Berechnungsdateiindizes.Count > 0 Then
              'sogar u.U. gelöschte Meßstapel mit einbeziehen und nicht nur die vorhandenen, da sonst andere Prüfungen IMMER bewirken, dass DIESE Prüfung hier nie erfolgt!
              Dim Berechnungen_beim_letzten_Meßstapel As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(alle_Berechnungsdateiindizes.Item(alle_Berechnungsdateiindizes.Count - 1))
              'Berechnungen_beim_letzten_Meßstapel.Count > 1 da ja im aktuellen Stapel die Sonderdatei Löschdatum_n.gsi enthalten sein muss und sonst Sonderfall nicht beachtet!
              boolAktuellerMeßstapelFertig = Berechnungen_beim_letzten_Meßstapel.Count > 1
            End If
            If boolAktuellerMeßstapelFertig Then
              If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Projekt wurde zuletzt am " & letzter_Bearbeitungstag.ToString("dd.MM.yyyy") & " bearbeitet." & Environment.NewLine & Environment.NewLine &
                                                                        "Möchten Sie nun einen neuen Meßstapel anlegen?",
                                                                      MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then
                boolNEUANFRAGE = True
              End If
            End If
          End If
        End If
      End If
      ' Always written, even after "No" or an early exit from the checks, which keeps the
      ' working-day question to one per day.
      Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datum_Messstapelabfrage", Now.ToString("dd.MM.yyyy"))
      If boolNEUANFRAGE Then
        ' Any earlier batch form is disposed first. The new one is shown modally, then disposed
        ' and cleared.
        Form_Dispose_x86(Globale_Objekte.myfrmMeßstapel)
        If Globale_Objekte.myfrmMeßstapel Is Nothing Then Globale_Objekte.myfrmMeßstapel = New frmMeßstapel
        Globale_Objekte.myfrmMeßstapel.Init(True)
        Globale_Objekte.myfrmMeßstapel.ShowDialog()
        Globale_Objekte.myfrmMeßstapel.Dispose() : Globale_Objekte.myfrmMeßstapel = Nothing
      End If
    Catch ex As Exception
      Funktionen.Fehlerdialog(ex, "Fehler bei der Überprüfung des letzten Bearbeitungs- bzw. GEO8-Übertragungsdatums!")
    End Try
  End Sub

End Class
