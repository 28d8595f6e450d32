''' <summary>
''' Severity levels for messages, in increasing order of detail.
''' </summary>
Public Enum MsgLevel
    NONE
    MSG
    [TRACE]
End Enum
