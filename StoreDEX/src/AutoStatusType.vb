''' <summary>
''' The AutoAdjuster states. The service and the controller name them differently, so each value
''' carries both names; -2 is left free for the controller's "unknown".
''' </summary>
''' <remarks>
''' ToString finds a value's name by a binary search of the names sorted by value. With the service's
''' name declared first in each pair and the single names last, that search lands on the service's
''' name, which the service writes to its log.
''' </remarks>
Public Enum AutoStatusType As Integer
    Failed = 0
    EXCEPTION = 0
    Starting = 1
    Idle = 1
    DirectoryNotExist = 2
    DIR_NOT_FOUND = 2
    Running = 3
    MW_OPEN = 3
    Processing = 4
    Working = 4
    Stoped = 5
    Stopped = 5
    Stopping = 6
    NOT_INSTALLED = 7
End Enum
