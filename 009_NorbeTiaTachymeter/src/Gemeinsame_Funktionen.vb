' Declares an empty, non-inheritable class under strict type checking.
Option Strict On

Public NotInheritable Class Gemeinsame_Funktionen

End Class
