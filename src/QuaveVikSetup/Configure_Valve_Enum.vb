''' <summary>
''' State Machine states used in Setup_Form to configure and initalise attached Smart Valves.
''' </summary>
Public Enum Configure_Valve_Enum As Integer
    ''' <summary>
    ''' Zero is the default, so an unassigned state reads as Configure_Valve_New.
    ''' </summary>
    Configure_Valve_New = 0
    Configure_Valve_Found = 1
    Configure_Valve_Check_NVM = 2
    Configure_Valve_Download_NVM = 3
    Configure_Valve_GUI_Init = 4
    Configure_Valve_Complete = 5
End Enum
