''' <summary>
''' Kind of measured quantities of a calculation; passed as the list position at which the
''' optional control point code is inserted into the point-code list (like the other callers: 1).
''' </summary>
Public Enum Messgrößen_Typ
    Winkelmaße = 1
End Enum
