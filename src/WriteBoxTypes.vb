''' <summary>
''' Write box value kinds: IntType is 0, FloatType is 1.
''' </summary>
Public Enum WriteBoxTypes As Integer
    IntType = 0
    FloatType = 1
End Enum
