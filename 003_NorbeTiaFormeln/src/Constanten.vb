''' <summary>
''' Integer enum with three correction choices; the namespace below adds byte enums for status codes
''' and angle options.
''' </summary>
Public Enum AbbildungskorrekturWerte As Integer
	Keine
	GK_UTM
	UTM_GK
End Enum

Namespace Formeln
Public Enum StatusCodes As Byte
	Ok
	Linksläufig
	RadiusNichtOk
	ReduktionNichtMöglich
End Enum

Public Enum WinkelOptionen As Byte
	Standard
	Rechts
	Links
End Enum
End Namespace
