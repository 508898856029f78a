' Seals the DetailView page-break item without adding any behaviour.
Imports Resco.Controls.DetailView

Public NotInheritable Class ItemPageBreak_MideVo
    Inherits ItemPageBreak

End Class
