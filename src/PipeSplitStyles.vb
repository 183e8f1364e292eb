''' <summary>
''' Four pipe split style options, numbered 0 to 3 in declared order.
''' </summary>
Public Enum PipeSplitStyles As Integer
    TwoWay = 0
    ThreeWay = 1
    DiverterValve = 2
    TJunction = 3
End Enum
