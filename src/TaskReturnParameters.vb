''' <summary>
''' Carries one task's outcome: target host, start and end times, returned value and return code,
''' error text, a completion flag and the task's unique identifier.
''' </summary>
Friend Class TaskReturnParameters
    Protected Friend Property Host As String
    Protected Friend Property StartTime As DateTime
    Protected Friend Property EndTime As DateTime
    Protected Friend Property RetVal As String
    Protected Friend Property RetCode As ProfilerBaseClass.DeviceReturnValues
    Protected Friend Property ErrMsg As String
    Protected Friend Property TrulyCompleted As Boolean
    Protected Friend Property UniqueID As String

End Class
