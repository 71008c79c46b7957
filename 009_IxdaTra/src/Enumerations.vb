Option Explicit On
Option Strict On
Option Infer Off


''' <summary>
''' Aliases share values, so CanExist, NotRequired, None and Min compare equal, and ToString may
''' return any of those names.
''' </summary>
Public Enum EngineTaskPriority
    CanExist = 0
    NotRequired = 0
    None = 0
    Min = 0
    Low = 1
    Medium = 2
    Normal = 2
    High = 3
    MustExecute = 4
    Max = 4
End Enum

Public Enum EngineTaskInfo
    LastStartTime = 0
    LastEndTime = 1
    LastExecutionTime = 2
    AverageExecutionTime = 3
    Enabled = 4
    ExceededLastAllottedExecutionTime = 5
    Priority = 6
End Enum
