Imports Resco.Controls.DetailView

''' <summary>
''' Behaves exactly like ItemPageBreak and adds no members.
''' </summary>
Public NotInheritable Class ItemPageBreak_GeoInt
    Inherits ItemPageBreak

End Class
