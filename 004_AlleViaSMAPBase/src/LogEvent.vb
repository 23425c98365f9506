''' <summary>
''' Bit flags with one bit per level. All is 63, and AllWithoutException leaves out the 16 bit,
''' giving 47.
''' </summary>
<Flags()>
Public Enum LogEvent
    APP_FUNCTIONALITY = 1
    INFORMATION = 2
    WARNING = 4
    [ERROR] = 8
    EXCEPTION = 16
    DEBUG = 32

    All = APP_FUNCTIONALITY Or INFORMATION Or WARNING Or [ERROR] Or EXCEPTION Or DEBUG
    AllWithoutException = APP_FUNCTIONALITY Or INFORMATION Or WARNING Or [ERROR] Or DEBUG

End Enum
