''' <summary>
''' Pump style options: SingleConnector is 0, DoubleConnector is 1.
''' </summary>
Public Enum PumpStyles As Integer
    SingleConnector = 0
    DoubleConnector = 1
End Enum
