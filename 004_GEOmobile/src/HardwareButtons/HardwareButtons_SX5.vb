' Key codes for five hardware buttons, each with a shift variant, and modifier values that are
' distinct powers of two, so they can be combined as flags.
Namespace HardwareButtons

  Public Enum KeysHardware
    Hardware1 = &HC1
        Hardware2 = &HC2
        Hardware3 = &HC3
        Hardware4 = &HC4
        Hardware5 = &HC5
        Hardware1_Shift = &H125
        Hardware2_Shift = &H126
        Hardware3_Shift = &H127
        Hardware4_Shift = &H128
        Hardware5_Shift = &H129
  End Enum

  Public Enum KeyModifiers
    None = &H0
    Alt = &H1
    Control = &H2
    Shift = &H4
    Windows = &H8
    Modkeyup = &H1000
  End Enum

End Namespace
