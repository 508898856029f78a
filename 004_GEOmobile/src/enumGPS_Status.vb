''' <summary>
''' Fix states of the GNSS display; each value is the index of its image in the fix-status image
''' lists (0 no fix, 1 float, 2 fix, 3 antenna offline).
''' </summary>
Public Enum enumGPS_Status
    kein_Fix = 0
    Float = 1
    Fix = 2
    keine_Verbindung = 3
End Enum
