''' <summary>
''' The values used in Form_Closing to determine if the Setup_Form is closing due to User request.
''' </summary>
Public Enum Close_Reason_Enum As Integer
    ''' <summary>
    ''' Being zero, None is what an unassigned close reason holds.
    ''' </summary>
    None = 0
    User_Request = 1
    MainForm_Request = 2
    COM_Disconnect = 3
    Timeout = 4
End Enum
