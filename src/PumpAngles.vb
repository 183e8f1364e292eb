''' <summary>
''' Four pump angle options, each valued at the number in its name.
''' </summary>
Public Enum PumpAngles As Integer
    Angle0 = 0
    Angle90 = 90
    Angle180 = 180
    Angle270 = 270
End Enum
