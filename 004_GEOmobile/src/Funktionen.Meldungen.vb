Partial Public NotInheritable Class Funktionen

    ''' <summary>
    ''' Names for the values of Messagebox_mit_Auswahlliste_anzeigen: the default button and the
    ''' result are positions in its list of actions (0 = first action).
    ''' </summary>
    Public NotInheritable Class Meldungen

        Public Enum Aktionsbutton
            Speichern = 0
        End Enum

        Public Enum Ergebnis
            Aktion1 = 0
            Aktion2 = 1
            Aktion3 = 2
        End Enum

    End Class

End Class
