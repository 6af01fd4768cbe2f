''' <summary>
''' Values that Save_Log takes for its Short counters (iViewed, iCreated, iModified, iDeleted,
''' iApproved): 1 counts the action, 0 leaves it out.
''' </summary>
Public Enum enuLogStatus As Short
    ExecuteSQL = 0
End Enum

Public Enum enuLogAction As Short
    None = 0
    Add_New_Record = 1
    Update_A_Record = 1
End Enum

Public Enum LogType As Short
    Delete = 1
End Enum
