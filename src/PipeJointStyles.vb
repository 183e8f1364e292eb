''' <summary>
''' Pipe joint style options: Large is 0, Tight is 1.
''' </summary>
Public Enum PipeJointStyles As Integer
    Large = 0
    Tight = 1
End Enum
