''' <summary>
''' Pipe angle options numbered 0 to 3, not matching their names: Angle90 is 3.
''' </summary>
Public Enum PipeAngles As Integer
    Angle0 = 0
    Angle90 = 3
    Angle180 = 1
    Angle270 = 2
End Enum
