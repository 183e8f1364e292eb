''' <summary>
''' Four gauge angle options, each valued at the number in its name.
''' </summary>
Public Enum GaugeAngles As Integer
    Angle90 = 90
    Angle180 = 180
    Angle270 = 270
    Angle360 = 360
End Enum
