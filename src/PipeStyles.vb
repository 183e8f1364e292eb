''' <summary>
''' Five pipe style options, numbered 0 to 4 in declared order.
''' </summary>
Public Enum PipeStyles As Integer
    Square = 0
    Ellipse = 1
    Trangle = 2
    Slash = 3
    ScrewFeeder = 4
End Enum
