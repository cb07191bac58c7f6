' Runs the NVM setup for one valve device as a state machine held in Configure_Status. A caller
' first claims a device in the New state through check_and_set_Found. NVM_Download then schedules
' a read of the EEPROM format datum. When that read completes, NVM_Version_SI_Finished allocates
' the matching NVM layout, resolves the named datums through NVM_Finalize and schedules the
' download of the whole datum array. When that download completes, the status becomes GUI_Init and
' Finish_Init is called. A failure at any step, or a lost-device callback for this Device_ID, puts
' the status back to New so the sequence can start again.
Imports System.Threading

Imports SellaLia

Partial Public Class Configure_Valve_Class
    Inherits System.Windows.Forms.Form

#Region "NVM Cross Download"

    ''' <summary>
    ''' Must run before either NVM_Download overload. It builds both schedule items and attaches
    ''' their Finished handlers. NVM_SI is created with no target because its datum array only
    ''' exists after Allocate.
    ''' </summary>
    Public Sub NVM_Init()
        NVM_Version = NVM_List.EEPROM_Format()
        NVM_Version_SI = New TX_Sched_Item_Download_to_Datum_Array_Class(Device_ID, {NVM_Version})
        NVM_SI = New TX_Sched_Item_Download_to_Datum_Array_Class

        AddHandler NVM_Version_SI.Finished, AddressOf NVM_Version_SI_Finished
        AddHandler NVM_SI.Finished, AddressOf NVM_SI_Finished

        Configure_Status = Configure_Valve_Enum.Configure_Valve_New
    End Sub

    Public Function check_and_set_Found() As Boolean
        ' Atomically moves New to Found. Only the caller that made the change gets True, and later calls
        ' get False until the status returns to New.
        Return (Configure_Valve_Enum.Configure_Valve_New = Interlocked.CompareExchange(Configure_Status, Configure_Valve_Enum.Configure_Valve_Found, Configure_Valve_Enum.Configure_Valve_New))
    End Function

    ''' <summary>
    ''' Acts only in Found, so the device must already have been claimed. The watcher is given both
    ''' items before anything is scheduled. The status moves to Check_NVM, so a repeated call does
    ''' nothing until the status returns to Found.
    ''' </summary>
    Public Sub NVM_Download(ByVal Watcher_Obj As TXSI_Watcher_Class)
        If (Configure_Valve_Enum.Configure_Valve_Found = Configure_Status) Then
            Watcher_Obj.Add({NVM_Version_SI, NVM_SI})
            Configure_Status = Configure_Valve_Enum.Configure_Valve_Check_NVM
            COM_Manager.TX_Scheduler.Schedule_Item(NVM_Version_SI)
        End If
    End Sub

    ''' <summary>
    ''' Same transition as the overload above, but without registering the items with a watcher.
    ''' </summary>
    Public Sub NVM_Download()
        If (Configure_Valve_Enum.Configure_Valve_Found = Configure_Status) Then
            Configure_Status = Configure_Valve_Enum.Configure_Valve_Check_NVM
            COM_Manager.TX_Scheduler.Schedule_Item(NVM_Version_SI)
        End If
    End Sub

    Public Sub NVM_Version_SI_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        If Not (Finished_Reason_Enum.Completed = reason) Then
            ' Any reason other than Completed returns to New so that check_and_set_Found can claim
            ' the device again.
            Configure_Status = Configure_Valve_Enum.Configure_Valve_New
            Exit Sub
        End If

        ' Chooses the layout from the version value just read. Nothing means that value has no
        ' known layout.
        NVM = NVM_List.Allocate(NVM_Version.Last_Value)

        If (IsNothing(NVM)) Then
            Configure_Status = Configure_Valve_Enum.Configure_Valve_New
            Exit Sub
        End If

        ' NVM_Finalize throws when a required name is missing, so the data download is only
        ' scheduled once every name has resolved; otherwise the status returns to New as above.
        Try
            NVM_Finalize()
        Catch ex As ApplicationException
            Configure_Status = Configure_Valve_Enum.Configure_Valve_New
            Exit Sub
        End Try

        ' The data item is bound to this device and the allocated array only here, because the
        ' array is created by Allocate above.
        NVM_SI.Set_Array(Device_ID, NVM.NVM_Datum_Array)
        Configure_Status = Configure_Valve_Enum.Configure_Valve_Download_NVM
        COM_Manager.TX_Scheduler.Schedule_Item(NVM_SI)
    End Sub

    Public Sub NVM_SI_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        ' A failed data download also falls back to New, so the next claim repeats the version
        ' read before downloading again.
        If (Not (Finished_Reason_Enum.Completed = reason)) Then
            Configure_Status = Configure_Valve_Enum.Configure_Valve_New
            Exit Sub
        End If

        ' The status is set before Finish_Init runs, so it already reads GUI_Init during that
        ' call.
        Configure_Status = Configure_Valve_Enum.Configure_Valve_GUI_Init

        Finish_Init()
    End Sub

#End Region

#Region "Title with Device Name"
    ''' <summary>
    ''' Handles found callbacks for any device, not only this one. Only a lost callback whose ID
    ''' matches Device_ID resets this form's status.
    ''' </summary>
    Protected Sub Found_Device_CB(ByVal Other_Device_ID As ID_types_e, ByVal found As Boolean)
        If (found) Then
            ' The title is only changed at Complete. Other found callbacks are ignored.
            If (Configure_Valve_Enum.Configure_Valve_Complete = Configure_Status) Then
                ' As a Static local, the delegate is created once per form instance instead of on
                ' every callback.
                Static update_title_del As MethodInvoker = AddressOf Update_Title

                ' BeginInvoke queues Update_Title on the form's UI thread and returns without
                ' waiting.
                BeginInvoke(update_title_del)
            End If
        Else
            If (Other_Device_ID = Device_ID) Then
                Configure_Status = Configure_Valve_Enum.Configure_Valve_New
            End If
        End If
    End Sub


    Protected Sub Update_Title()
        Text = "Configure QuaveVik " + Datatypes.ID_Name_Text(Device_ID, COM_Manager.COM.All_Devices_Found)
    End Sub

#End Region

    ''' <summary>
    ''' Requires NVM to be allocated. Each named datum is looked up and stored in a form field. A
    ''' missing name throws an ApplicationException carrying Find's message, which
    ''' NVM_Version_SI_Finished catches.
    ''' </summary>
    Protected Sub NVM_Finalize()
        Dim Error_Message As String = ""
        Dim temp_list As New List(Of Datum_Convert_Interface)
        Dim Angle_Center_Index As UInt16 = 0

        ' Find returns the datum's position through the ByRef index argument.
        If Not (NVM.Find("Angle Center", Angle_Center_Index)) Then
            Throw New ApplicationException("Invalid NVM (1)")
        End If

        Angle_Center = NVM.NVM_Datum_Array(Angle_Center_Index)

        ' Layout 2 and later starts with "Dump Spd Limit", which shifts every later index by one.
        If (2 <= NVM.SupportedFormat) Then
            ' Results arrive in temp_list in the order the names are passed. For example, "Serial
            ' Number" is at index 1 here but at index 0 in the branch for older layouts.
            If Not (NVM.Find({"Dump Spd Limit",
                             "Serial Number", "Mfg Week/Year", "Board Lot", "Board PN",
                         "Software PN", "Software Suffix",
                         "Valve Part No", "Valve Suffix", "Lever Length"}, temp_list, Error_Message)) Then
                Throw New ApplicationException(Error_Message)
            End If

            Dump_Spd_Limit = temp_list(0)
            Serial_Number = temp_list(1)
            Mfg_Week_Year = temp_list(2)
            Board_Lot = temp_list(3)
            Board_PN = temp_list(4)

            Software_PN = temp_list(5)
            Software_Suffix = temp_list(6)
            Valve_PN = temp_list(7)
            Valve_Suffix = temp_list(8)
            Lever_Length = temp_list(9)

            temp_list.Clear()
            If Not (NVM.Find({"Ride Height", "Raise Height", "Low Height Limit", "Angle Direction",
                             "Enable Ride Height when moving"}, temp_list, Error_Message)) Then
                Throw New ApplicationException(Error_Message)
            End If

            ' WritableData holds only the height group, in name order. It has five entries for
            ' layout 2 and later and four for older layouts.
            WritableData = temp_list.ToArray

            Standard_RH = WritableData(0)
            Raised_Height_Rel = WritableData(1)
            Lowered_Height_Rel = WritableData(2)
            Angle_Direction = WritableData(3)
            EnableRet2RH = WritableData(4)

        Else
            If Not (NVM.Find({"Serial Number", "Mfg Week/Year", "Board Lot", "Board PN",
                         "Software PN", "Software Suffix",
                         "Valve Part No", "Valve Suffix", "Lever Length"}, temp_list, Error_Message)) Then
                Throw New ApplicationException(Error_Message)
            End If

            ' This datum does not exist in older layouts, so any code that reads it must allow for
            ' Nothing.
            Dump_Spd_Limit = Nothing
            Serial_Number = temp_list(0)
            Mfg_Week_Year = temp_list(1)
            Board_Lot = temp_list(2)
            Board_PN = temp_list(3)

            Software_PN = temp_list(4)
            Software_Suffix = temp_list(5)
            Valve_PN = temp_list(6)
            Valve_Suffix = temp_list(7)
            Lever_Length = temp_list(8)

            temp_list.Clear()
            If Not (NVM.Find({"Ride Height", "Raise Height", "Low Height Limit", "Angle Direction"
                             }, temp_list, Error_Message)) Then
                Throw New ApplicationException(Error_Message)
            End If

            WritableData = temp_list.ToArray

            Standard_RH = WritableData(0)
            Raised_Height_Rel = WritableData(1)
            Lowered_Height_Rel = WritableData(2)
            Angle_Direction = WritableData(3)
            ' As with Dump_Spd_Limit, this is Nothing for layouts below 2.
            EnableRet2RH = Nothing
        End If

        ' The absolute set is built from the Clone results, while the relative set keeps the
        ' datums read from NVM.
        Raised_Height_Abs = Raised_Height_Rel.Clone
        Lowered_Height_Abs = Lowered_Height_Rel.Clone

        ' Both arrays share the same Standard_RH entry and differ only in their raised and lowered
        ' entries.
        All_Ride_Heights_Abs = {Standard_RH, Raised_Height_Abs, Lowered_Height_Abs}

        All_Ride_Heights_Rel = {Standard_RH, Raised_Height_Rel, Lowered_Height_Rel}
    End Sub

    ''' <summary>
    ''' Uses the pending Next_Value when it is valid, otherwise the last value read, so the limit
    ''' follows an edit that has not been sent yet. For example, a pending value of 100 gives 105.
    ''' </summary>
    Private Function StandardRhPlusFive() As Double
        Dim Current_RH As Double
        If (Standard_RH.IsNextValid) Then
            Current_RH = Standard_RH.Next_Value
        Else
            Current_RH = Standard_RH.Last_Value
        End If
        Return Current_RH + 5.0
    End Function

    ''' <summary>
    ''' Adds Standard_RH's own Default_Maximum to the current ride height. With 100 and a maximum of
    ''' 50, the result is 150.
    ''' </summary>
    Private Function StandardRhPlusMaximum() As Double
        Dim Current_RH As Double
        If (Standard_RH.IsNextValid) Then
            Current_RH = Standard_RH.Next_Value
        Else
            Current_RH = Standard_RH.Last_Value
        End If
        Return Current_RH + Standard_RH.Default_Maximum
    End Function

    ''' <summary>
    ''' The offset comes from Lowered_Height_Abs, not from Standard_RH. With a ride height of 100
    ''' and a minimum of -20, the result is 80.
    ''' </summary>
    Private Function StandardRhPlusLoweredMinimum() As Double
        Dim Current_RH As Double
        If (Standard_RH.IsNextValid) Then
            Current_RH = Standard_RH.Next_Value
        Else
            Current_RH = Standard_RH.Last_Value
        End If
        Return Current_RH + Lowered_Height_Abs.Default_Minimum
    End Function

    ''' <summary>
    ''' Mirror of StandardRhPlusFive. A last value of 100 with no valid pending value gives 95.
    ''' </summary>
    Private Function StandardRhMinusFive() As Double
        Dim Current_RH As Double
        If (Standard_RH.IsNextValid) Then
            Current_RH = Standard_RH.Next_Value
        Else
            Current_RH = Standard_RH.Last_Value
        End If
        Return Current_RH - 5.0
    End Function

    ''' <summary>
    ''' Clear returns both fields to None and False. ResetFlags does exactly the same thing.
    ''' </summary>
    Protected Structure Close_Flags_Struct
        Public Reason As Close_Reason_Enum
        Public Processed_Mode_Override As Boolean

        Public Sub Clear()
            Reason = Close_Reason_Enum.None
            Processed_Mode_Override = False
        End Sub

        Public Sub ResetFlags()
            Clear()
        End Sub
    End Structure

    Protected Enum Cab_Control_Enum As Integer
        Normal = 0
        GetCurrentMode = 1
        SendMode = 2
        CommandedMode = 3
        Overridden = 4
        ExitMode = 5
    End Enum

    Protected Delegate Sub Enable_Cab_Controls_Delegate(ByVal enable As Boolean)

    Public Delegate Sub FormNotClosing_Delegate(ByVal sender As Object)

    ''' <summary>
    ''' Down, Level and Up are -1, 0 and 1, so the sign of the value matches the direction.
    ''' </summary>
    Public Enum Height_Enum As Integer
        Down = -1
        Level = 0
        Up = 1
    End Enum

    Protected Enum Progress_Enum As Integer
        Ok = 0
        Cancelled = 1
        Failed = 2
    End Enum

    ''' <summary>
    ''' The Byte base type stores these values as 0 and 1.
    ''' </summary>
    Public Enum Raise_Direction_Enum As Byte
        Clockwise = 0
        Counter_Clockwise = 1
    End Enum

    Protected Delegate Sub Update_COM_Status_Del(ByVal pc_accepted_bytes As Double, ByVal pc_Response_OnTime As Double)

    ''' <summary>
    ''' did_change is passed ByRef, so the called method can set it for the caller.
    ''' </summary>
    Public Delegate Sub Update_Display_Delegate(ByVal Next_Message As SV_Process_Packet_Message, ByRef did_change As Boolean)

End Class
