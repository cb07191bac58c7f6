' Main window of a setup tool for valves reached over an RS-485 serial link that a COM_485_Class
' manages. On show it opens the saved port, or asks for one through the port dialog, hooks the
' manager's closing, device-found and receive-statistics events, and schedules a ping. Device
' reports arrive off the UI thread and are marshalled with BeginInvoke. Each one creates a
' Configure_Valve_Class per ID and adds a list box row, and the row-to-ID map behind those rows
' drives Configure, Recalibrate and the info box. Closing is a staged handshake kept in
' Close_Flags: shown valve windows are asked to close, the manager is told to shut down, its
' COM_Closing event unhooks everything, and once no shown window remains the valves are cleared
' and the form either reopens a port or exits. Menu items also save and load NVM dump files and
' hand the link to a firmware loader dialog.
Imports SellaLia

Partial Public Class frmQuaveVikSetupMain

#Region " Constructor "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Call Devices_Init()

        ' Enables the manual item only if its PDF sits beside the executable, and copies the stats
        ' setting to the check mark. If that changes the mark, CheckedChanged runs Manage_PC_RX
        ' while COM_Manager is still Nothing, so it only saves the same setting back.
        Call MenuItems_Init()
    End Sub
#End Region

#Region " Closing "

    ''' <summary>
    ''' User and application-exit closes are always cancelled here, and confirmed exits go through
    ''' the shutdown handshake instead. Any other close reason lets the form close but still tells
    ''' the manager to shut down, without waiting on valve windows.
    ''' </summary>
    Protected Sub frmQuaveVikSetupMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Select Case e.CloseReason
            Case CloseReason.None, CloseReason.UserClosing, CloseReason.ApplicationExitCall
                If MessageBox.Show("Are you sure you want to exit " & Application.ProductName & "?", "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Close_Flags.COM_State = Closing_COM_State_Enum.Shutdown
                    Call Pre_Shutdown(True)
                End If
                ' Cancelled even on Yes: the form actually closes later through Shutdown's
                ' Application.Exit, which raises FormClosing again with ApplicationExitCall.
                ' Shutdown removes this handler first so that second close is not cancelled.
                e.Cancel = True
            Case Else
                Close_Flags.COM_State = Closing_COM_State_Enum.Shutdown
                Call Pre_Shutdown(False)
        End Select
    End Sub

    ''' <summary>
    ''' This is a control wrapper for closing Config_Valve Windows
    ''' </summary>
    ''' <param name="FormClosed_CB"></param>
    ''' <remarks></remarks>
    Protected Sub Undo_Waiting_For_FormClosed(ByVal FormClosed_CB As FormClosedEventHandler, ByVal FormNotClosing_CB As Configure_Valve_Class.FormNotClosing_Delegate)
        ' Ends a wait on valve windows by detaching the given callbacks from every valve that
        ' still exists; passing Nothing for either callback leaves that event attached.
        ' RemoveHandler of a delegate that was never added has no effect, so this is safe to call
        ' twice.
        Close_Flags.Waiting_For_Form = False
        For Each valve As Configure_Valve_Class In Configure_Valve
            If IsNothing(valve) = False Then
                If IsNothing(FormClosed_CB) = False Then
                    RemoveHandler valve.FormClosed, FormClosed_CB
                End If
                If IsNothing(FormNotClosing_CB) = False Then
                    RemoveHandler valve.FormNotClosing, FormNotClosing_CB
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when at least one valve window has been shown, attaching the callbacks to each
    ''' such window so its close can be waited on. Valves whose window never appeared have nothing
    ''' to wait for and are dropped from the array. Example: three valves with only one window ever
    ''' shown returns True and leaves just that valve in the array.
    ''' </summary>
    Protected Function Waiting_For_FormClosed(ByVal FormClosed_CB As FormClosedEventHandler, ByVal FormNotClosing_CB As Configure_Valve_Class.FormNotClosing_Delegate) As Boolean
        Dim Waiting_For_Close As Boolean = False
        ' The enum loop variable walks array indexes 0 to 13, which double as device IDs.
        For ID As ID_types_e = CType(0, ID_types_e) To CType(Configure_Valve.GetUpperBound(0), ID_types_e)
            Dim valve As Configure_Valve_Class = Configure_Valve(ID)
            If IsNothing(valve) = False Then
                If valve.Has_Shown Then
                    If IsNothing(FormClosed_CB) = False Then
                        AddHandler valve.FormClosed, FormClosed_CB
                    End If
                    If IsNothing(FormNotClosing_CB) = False Then
                        AddHandler valve.FormNotClosing, FormNotClosing_CB
                    End If
                    Waiting_For_Close = True
                Else
                    Configure_Valve(ID) = Nothing
                End If
            End If
        Next
        Return Waiting_For_Close
    End Function
#End Region

#Region " Form Load "
    Protected Sub frmQuaveVikSetupMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Routes unhandled exceptions from the UI thread and from every other thread in the
        ' process to shared handlers.
        AddHandler Application.ThreadException, AddressOf Common_App.ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Common_App.UnhandledException_Handler
    End Sub
    Protected Sub frmQuaveVikSetupMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Controls stay disabled until the first ping's watcher finishes and Ping_Watcher_Finished
        ' re-enables them.
        Call Disable_When_No_COM()
        If COM_Dialog.TryOpenWithDefaults(My.Settings.Serial_Port) Then
            Call Add_485_COM(New COM_485_Class(COM_Dialog.COM))
            Call ping_devices()
        Else
            ' The saved port did not open, so the port dialog is shown; cancelling it exits the
            ' application.
            Call Reopen_COM()
        End If
    End Sub
#End Region

#Region " FormClosed Events "

    ''' <summary>
    ''' Shared state of the closing handshake. Being a structure kept in a field, its members are
    ''' assigned in place; copying it to a local would change only the copy.
    ''' </summary>
    Protected Close_Flags As New Close_Flags_Struct
    ''' <summary>
    ''' Runs as each waited-on valve window closes. It moves on only once the link has closed, or
    ''' there is no link, or no device is still marked found; otherwise the wait continues for the
    ''' remaining windows.
    ''' </summary>
    Public Sub ConfigForm_Closed_Invoke(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If Close_Flags.COM_Close_Reason <> COM_Close_Reason_Enum.Open OrElse IsNothing(COM_Manager.COM) OrElse COM_Manager.COM.Device_Found_Count = 0 Then
            Close_Flags.Waiting_For_Form = False
            Static all_closed_del As New MethodInvoker(AddressOf AllConfigForms_Closed_CB)
            ' Deferred with BeginInvoke so the final step runs after the window's close event has
            ' finished on the UI thread.
            BeginInvoke(all_closed_del)
        End If
    End Sub

    ''' <summary>
    ''' With the link still open, it only asks the manager to shut down; the COM_Closing event that
    ''' follows comes back through COM_Closed_CB to the disposal step. If the link has already
    ''' closed, it shows any error and disposes now.
    ''' </summary>
    Public Sub AllConfigForms_Closed_CB()
        If IsNothing(COM_Manager) = False Then
            Select Case Close_Flags.COM_Close_Reason
                Case COM_Close_Reason_Enum.Open
                    COM_Manager.setShutdown()
                    Exit Sub
                Case COM_Close_Reason_Enum.AccessDenied, COM_Close_Reason_Enum.Read_Error, COM_Close_Reason_Enum.Write_Error
                    ' Enum.GetName puts the member name, such as Read_Error, into the message.
                    MessageBox.Show(Me, "Port " & COM_Dialog.COM.Last_COM_Port_Used & " communications error " & [Enum].GetName(GetType(COM_Close_Reason_Enum), Close_Flags.COM_Close_Reason), "Port " & COM_Dialog.COM.Last_COM_Port_Used & " communications error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
            Call finish_485_Dispose()
        End If
    End Sub

    Protected Structure Close_Flags_Struct
        Dim COM_State As Closing_COM_State_Enum
        Dim Waiting_For_Form As Boolean
        Dim COM_Close_Reason As COM_Close_Reason_Enum

        ''' <summary>
        ''' Resets to the state of a freshly opened link; Add_485_COM calls this for every new
        ''' manager.
        ''' </summary>
        Public Sub Clear()
            COM_State = Closing_COM_State_Enum.None
            Waiting_For_Form = False
            COM_Close_Reason = COM_Close_Reason_Enum.Open
        End Sub
    End Structure
    ''' <summary>
    ''' Records what to do once the link has closed. None at close time means an unexpected loss and
    ''' becomes ReopenCOM. Loading_Firmware covers the time the loader dialog owns the link.
    ''' Shutdown ends in Application.Exit.
    ''' </summary>
    Protected Enum Closing_COM_State_Enum As Byte
        None = 0
        Loading_Firmware = 1
        ReopenCOM = 2
        Shutdown = 3
    End Enum

#End Region

#Region " COM Checking "

    ''' <summary>
    ''' Port setup dialog. Its COM object both seeds each new COM_485_Class and supplies the last
    ''' port name saved to settings.
    ''' </summary>
    Protected COM_Dialog As New Comm_Setup


    ''' <summary>
    ''' Nothing between finish_485_Dispose and the next Add_485_COM.
    ''' </summary>
    Protected WithEvents COM_Manager As COM_485_Class

    Protected Const Source_File_Debug_ID As String = "QuaveVik_Setup_Main: "
#End Region

#Region " PC Incoming COM Status "
    ''' <summary>
    ''' Latest accepted-bytes percentage; -1 means none received yet, which the label shows as
    ''' dashes.
    ''' </summary>
    Protected pc_accbytes As Double = -1
    Protected Sub PC_Accepted_Bytes_Handler(ByVal pc_accepted As Double)
        ' Only stored here, on the link's thread; it reaches the screen on the next OnTime event.
        pc_accbytes = pc_accepted
    End Sub
    ''' <summary>
    ''' Example: 97.5 shows as "Accepted Bytes: 97.50%", and -1 as "Accepted Bytes: ---.--%".
    ''' </summary>
    Protected Sub PC_Accepted_Bytes_CB(ByVal pc_accepted As Double)
        Dim str As New Text.StringBuilder
        str.Append("Accepted Bytes: ")
        If pc_accepted >= 0 Then
            str.Append(pc_accepted.ToString("F2"))
        Else
            str.Append("---.--")
        End If
        str.Append("%")
        lblCOM_Status.Text = str.ToString
    End Sub
    ''' <summary>
    ''' Called from the link's thread. pc_OnTime is indexed by device ID, so it needs an entry for
    ''' every valve's ID. The label update is marshalled because it touches a UI control.
    ''' </summary>
    Protected Sub PC_RX_OnTime_Handler(ByVal pc_OnTime As Double())
        For Each valve As Configure_Valve_Class In Configure_Valve
            If IsNothing(valve) = False Then
                valve.Update_COM_Status(pc_accbytes, pc_OnTime(CInt(valve.Device_ID)))
            End If
        Next
        Dim deleg As New Accepted_Bytes_Delegate(AddressOf PC_Accepted_Bytes_CB)
        BeginInvoke(deleg, pc_accbytes)
    End Sub
    ''' <summary>
    ''' Removes before adding, so repeated calls with True never attach a handler twice. False also
    ''' clears every valve's status and the label. Does nothing while there is no manager or port.
    ''' </summary>
    Protected Sub Manage_PC_RX(ByVal [add] As Boolean)
        If IsNothing(COM_Manager) = False AndAlso IsNothing(COM_Manager.COM) = False Then
            With COM_Manager.COM
                RemoveHandler .PC_Accepted_Bytes_Event, AddressOf PC_Accepted_Bytes_Handler
                RemoveHandler .PC_RX_OnTime_Event, AddressOf PC_RX_OnTime_Handler

                If [add] Then
                    AddHandler .PC_Accepted_Bytes_Event, AddressOf PC_Accepted_Bytes_Handler
                    AddHandler .PC_RX_OnTime_Event, AddressOf PC_RX_OnTime_Handler
                Else
                    For Each valve As Configure_Valve_Class In Configure_Valve
                        If IsNothing(valve) = False Then
                            valve.Clear_COM_Status()
                        End If
                    Next
                    ' Queued rather than set directly, because this runs from COM_Closed_Invoke,
                    ' which the manager may raise off the UI thread.
                    BeginInvoke(New MethodInvoker(Sub() lblCOM_Status.Text = ""))
                End If
            End With
        End If
    End Sub
#End Region

#Region " COM OnTime "
    ''' <summary>
    ''' Needs COM_Manager and its COM to exist. With False only the changed event is detached; the
    ''' Device_Found_Handler property keeps its last delegate.
    ''' </summary>
    Protected Sub Manage_COM_Handlers(ByVal [add] As Boolean)
        With COM_Manager.COM
            RemoveHandler .Device_Found_Changed, AddressOf Device_Found_Changed_Invoke
            If [add] Then
                AddHandler .Device_Found_Changed, AddressOf Device_Found_Changed_Invoke
                .Device_Found_Handler = AddressOf Device_Found_Handler_Invoke

            End If
        End With
    End Sub
#End Region

#Region " COM Closed Event "


    Protected Sub Manage_COM_Manager_Handlers(ByVal [add] As Boolean)
        ' Same remove-then-add pattern, so the handler is attached at most once.
        RemoveHandler COM_Manager.COM_Closing, AddressOf COM_Closed_Invoke
        If [add] Then
            AddHandler COM_Manager.COM_Closing, AddressOf COM_Closed_Invoke
        End If
    End Sub

    ''' <summary>
    ''' Raised by the manager when the link closes, possibly off the UI thread. All link handlers
    ''' are detached first so the dying link can raise nothing more. From the valve windows only
    ''' FormNotClosing is dropped, which leaves windows already closing able to report through
    ''' FormClosed.
    ''' </summary>
    Public Sub COM_Closed_Invoke(ByVal Reason As COM_Close_Reason_Enum, ByVal Errormsg As Object)
        Close_Flags.COM_Close_Reason = Reason

        Call Manage_COM_Manager_Handlers(False)
        Call Manage_COM_Handlers(False)
        Call Manage_PC_RX(False)

        Call Undo_Waiting_For_FormClosed(Nothing, AddressOf FormNotClosing_CB)

        ' Example: a cable pulled during normal use leaves state None, which becomes ReopenCOM so
        ' the port dialog appears after cleanup. A chosen exit keeps Shutdown.
        If Close_Flags.COM_State = Closing_COM_State_Enum.None Then
            Close_Flags.COM_State = Closing_COM_State_Enum.ReopenCOM
        End If

        Static com_closed_del As New MethodInvoker(AddressOf COM_Closed_CB)

        BeginInvoke(com_closed_del)
    End Sub

    ''' <summary>
    ''' UI-thread half of the close. If no wait is already running, it waits on every shown valve
    ''' window; with none, it disposes at once. Otherwise the last window's close reaches
    ''' AllConfigForms_Closed_CB, which disposes because the close reason is no longer Open.
    ''' </summary>
    Public Sub COM_Closed_CB()
        Disable_When_No_COM()
        If Close_Flags.Waiting_For_Form = False Then
            Close_Flags.Waiting_For_Form = Waiting_For_FormClosed(AddressOf ConfigForm_Closed_Invoke, Nothing)
            If Close_Flags.Waiting_For_Form = False Then
                Call finish_485_Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears every valve and the device list, drops the manager, then acts on COM_State.
    ''' </summary>
    Protected Sub finish_485_Dispose()
        Clear_All_Valves()
        COM_Manager = Nothing
        If Close_Flags.COM_State = Closing_COM_State_Enum.ReopenCOM Then
            ' On OK, Add_485_COM resets COM_State to None; on cancel, Shutdown sets it to
            ' Shutdown.
            Call Reopen_COM()
        End If
        ' Runs on the state Reopen_COM left behind. A value still at ReopenCOM means neither
        ' branch changed it, and that is raised as an exception.
        Select Case Close_Flags.COM_State
            Case Closing_COM_State_Enum.ReopenCOM
                Throw New ApplicationException("Unknown code path in Shutdown")
            Case Closing_COM_State_Enum.Shutdown
                Call Shutdown()
        End Select
    End Sub

    ''' <summary>
    ''' Order matters: flags are reset and handlers attached before Start, so no closing or device
    ''' event from the new link goes unheard. The valve class gets the same manager through its
    ''' shared field.
    ''' </summary>
    Public Sub Add_485_COM(ByVal COM_Obj As COM_485_Class)
        COM_Manager = COM_Obj
        Close_Flags.Clear()

        Configure_Valve_Class.COM_Manager = COM_Manager


        Call Manage_COM_Manager_Handlers(True)
        Call Manage_COM_Handlers(True)
        Call Manage_PC_RX(My.Settings.Enable_Stats)

        COM_Manager.Start()

    End Sub
#End Region

#Region " Device Watcher "

#Region " Ping Devices and Devices Dictionary"
    ''' <summary>
    ''' One slot per device ID 0 to 13. A slot is Nothing until that device is found, and again
    ''' after it is dropped or cleared.
    ''' </summary>
    Private Configure_Valve(13) As Configure_Valve_Class
    ''' <summary>
    ''' Maps a list box row index to a device ID. Keys must stay 0 to Count-1 in list box order;
    ''' List_Device, Device_Found_Changed_CB and Clear_All_Valves keep them in step.
    ''' </summary>
    Private Listed_Device_ID As New Dictionary(Of Int32, ID_types_e)

    ''' <summary>
    ''' Ping item reused for every refresh; the watcher raises Finished once it completes.
    ''' </summary>
    Protected TX_Sched_ping_devices As New TX_Sched_Item_Ping_Class
    Protected WithEvents Ping_Watcher As New TXSI_Watcher_Class(TX_Sched_ping_devices)

    Protected Sub Devices_Init()
        AddHandler Ping_Watcher.Finished, AddressOf Ping_Watcher_Finished_Invoke
    End Sub
#End Region

    ''' <summary>
    ''' This is a very convoluted way of setting this variable.
    ''' Instead of just checking if the watcher is running, we have to assume it isn't running already
    ''' then set the watcher on the watcher
    ''' then ping_devices.  Then if the value is false fire a msgbox up saying there is a problem.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Ping_Watcher_Active As Boolean = False 'This is a magic reference and should not be used to check to see if the Ping_watater is running
    ''' <summary>
    ''' Marshals itself to the UI thread. The flag makes devices found during this ping download
    ''' through the watcher. Controls stay disabled until Ping_Watcher_Finished re-enables them.
    ''' </summary>
    Protected Sub ping_devices()
        If Me.InvokeRequired Then
            Static ping_devices_del As New MethodInvoker(AddressOf ping_devices)
            BeginInvoke(ping_devices_del)
            Exit Sub
        End If
        Ping_Watcher_Active = True 'This is a magic reference and should not be used to check to see if the Ping_watater is running
        Disable_When_No_COM()
        COM_Manager.TX_Scheduler.Schedule_Item(TX_Sched_ping_devices)
    End Sub

#Region " ID Checked "

    ''' <summary>
    ''' Called from the link's thread for each reply. It blocks until the previously queued call has
    ''' run before queueing the next, so at most one is pending and reports are handled in arrival
    ''' order.
    ''' </summary>
    Protected Sub Device_Found_Handler_Invoke(ByVal Device_ID As ID_types_e, ByVal found As Boolean)
        Static LastMethodinvoke As IAsyncResult = Nothing
        If IsNothing(LastMethodinvoke) = False AndAlso LastMethodinvoke.IsCompleted = False Then
            EndInvoke(LastMethodinvoke)
        End If
        Static found_handler_del As New Device_Found_Delegate(AddressOf Device_found_Handler)
        LastMethodinvoke = BeginInvoke(found_handler_del, Device_ID, found)
    End Sub

    ''' <summary>
    ''' A valve window refused to close during a shutdown. While the link is still open, the
    ''' shutdown is abandoned and the form returns to normal use.
    ''' </summary>
    Protected Sub FormNotClosing_CB(ByVal sender As Object)
        If Close_Flags.COM_Close_Reason = COM_Close_Reason_Enum.Open Then
            Call Undo_Shutdown()
        End If
    End Sub



    ''' <summary>
    ''' Devices are accepted only while COM_State is None, so nothing new is built while the form is
    ''' closing, reopening or loading firmware. The valve object is created on first report. NVM is
    ''' downloaded only when check_and_set_Found returns True, and through the watcher while a ping
    ''' runs.
    ''' </summary>
    Protected Sub Device_found_Handler(ByVal Device_ID As ID_types_e, ByVal found As Boolean)
        If Close_Flags.COM_State = Closing_COM_State_Enum.None AndAlso found Then
            If IsNothing(Configure_Valve(Device_ID)) Then
                Configure_Valve(Device_ID) = New Configure_Valve_Class(Device_ID)
            End If

            If Configure_Valve(Device_ID).check_and_set_Found Then
                If Ping_Watcher_Active Then
                    Configure_Valve(Device_ID).NVM_Download(Ping_Watcher)
                Else
                    Configure_Valve(Device_ID).NVM_Download()
                End If
            End If
        Else
            ' Found reports arriving in any closing state, and not-found reports, set the device
            ' back to not found on the link.
            COM_Manager.COM.Device_Found(Device_ID) = False
        End If
    End Sub

    Protected Sub Device_Found_Changed_Invoke(ByVal Device_ID As ID_types_e, ByVal found As Boolean)
        Static LastMethodinvoke As IAsyncResult = Nothing
        ' Called on the UI thread too (Close_Hidden_Valves). There the call is only queued behind
        ' the pending one: Mono's EndInvoke does not run queued calls, so it would wait forever.
        If IsNothing(LastMethodinvoke) = False AndAlso LastMethodinvoke.IsCompleted = False AndAlso InvokeRequired Then
            EndInvoke(LastMethodinvoke)
        End If
        Static found_changed_del As New Device_Found_Delegate(AddressOf Device_Found_Changed_CB)
        LastMethodinvoke = BeginInvoke(found_changed_del, Device_ID, found)
    End Sub

    ''' <summary>
    ''' Found adds a row. Lost drops the device's valve slot and row, and shows the no-devices guide
    ''' if that leaves the list empty outside a ping and outside any closing state.
    ''' </summary>
    Protected Sub Device_Found_Changed_CB(ByVal Device_ID As ID_types_e, ByVal found As Boolean)

        If found Then
            Call List_Device(Device_ID)
        Else
            Configure_Valve(Device_ID) = Nothing
            If IsNothing(COM_Manager.COM) = False Then
                Dim Found_Located As Boolean = False
                Dim Removed_Row As Integer
                ' Removal compacts the index map. Every entry after the removed one moves down one
                ' key, then the duplicate last key is dropped. Example: {0:3, 1:5, 2:7} losing
                ' device 5 becomes {0:3, 1:7}, which matches the list box after RemoveAt(1). The map
                ' is compacted first: RemoveAt may raise SelectedIndexChanged, which reads it.
                For count As Integer = 0 To Listed_Device_ID.Count - 1
                    If Found_Located Then
                        Listed_Device_ID(count - 1) = Listed_Device_ID(count)
                    ElseIf Listed_Device_ID(count) = Device_ID Then
                        Found_Located = True
                        Removed_Row = count
                    End If
                Next
                If Found_Located = True Then
                    Listed_Device_ID.Remove(Listed_Device_ID.Count - 1)
                    ' Clears the info box only when the removed row was the selected one; other
                    ' selections keep their text.
                    If Removed_Row = lbxDeviceListing.SelectedIndex Then
                        tbxDeviceInfo.Clear()
                    End If
                    lbxDeviceListing.Items.RemoveAt(Removed_Row)
                End If

                Select Case Close_Flags.COM_State
                    Case Closing_COM_State_Enum.None
                        If Ping_Watcher_Active = False AndAlso Listed_Device_ID.Count = 0 Then
                            ' During a ping the guide is left to Ping_Watcher_Finished, so rows
                            ' removed before a refresh do not raise it.
                            No_Devices_Guide()
                        End If
                End Select
            End If

        End If
    End Sub

    Protected Sub No_Devices_Guide()
        MessageBox.Show(Me, "Unsuccessful Communication:" & vbCrLf & _
                        "1. Check cable connections" & vbCrLf & _
                        "2. Make sure ignition is on" & vbCrLf & _
                        "3. Select refresh to list devices on the network", "Unsuccessful Communication", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
#End Region

    ''' <summary>
    ''' Asks every existing valve to close for application exit, then returns True if any of those
    ''' valves' devices is still found, so Pre_Shutdown knows it must wait.
    ''' </summary>
    Protected Function Close_All_Valves() As Boolean
        Dim Valve_Open As Boolean = False
        For ID As ID_types_e = CType(0, ID_types_e) To CType(Configure_Valve.GetUpperBound(0), ID_types_e)
            Dim valve As Configure_Valve_Class = Configure_Valve(ID)
            If IsNothing(valve) = False Then
                valve.Setup_App_Close()
                If COM_Manager.COM.Device_Found(ID) Then
                    Valve_Open = True
                End If
            End If
        Next
        Return Valve_Open
    End Function

    ''' <summary>
    ''' Before a refresh, marks each device whose window is not visible as not found. The
    ''' Device_Found_Changed that follows removes its row so the ping can list it again, while
    ''' devices with an open window keep their rows.
    ''' </summary>
    Protected Sub Close_Hidden_Valves()
        For ID As ID_types_e = CType(Configure_Valve.GetLowerBound(0), ID_types_e) To CType(Configure_Valve.GetUpperBound(0), ID_types_e)
            Dim valve As Configure_Valve_Class = Configure_Valve(ID)
            If IsNothing(valve) = False Then
                If valve.Visible = False Then
                    COM_Manager.COM.Device_Found(ID) = False
                End If
            End If
        Next
        Disable_When_No_COM()
    End Sub


    ''' <summary>
    ''' Drops every valve object and clears the info box, the index map and the list box together,
    ''' which keeps the map's keys matching the rows.
    ''' </summary>
    Protected Sub Clear_All_Valves()
        For ID As Integer = 0 To Configure_Valve.GetUpperBound(0)
            Dim valve As Configure_Valve_Class = Configure_Valve(ID)
            If IsNothing(valve) = False Then
                Configure_Valve(ID) = Nothing
            End If
        Next
        tbxDeviceInfo.Clear()
        Listed_Device_ID.Clear()
        lbxDeviceListing.Items.Clear()
    End Sub

#Region " Watcher Finished "

    ''' <summary>
    ''' Unlike the other marshalling helpers, this one drops a Finished report while the previous
    ''' one is still queued instead of waiting for it.
    ''' </summary>
    Protected Sub Ping_Watcher_Finished_Invoke(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        Static LastMethodinvoke As IAsyncResult = Nothing
        If IsNothing(LastMethodinvoke) OrElse LastMethodinvoke.IsCompleted Then
            Static watcher_finished_del As New SI_Finished_Delegate(AddressOf Ping_Watcher_Finished)
            LastMethodinvoke = BeginInvoke(watcher_finished_del, item, reason)
        End If
    End Sub

    Protected Sub Ping_Watcher_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        ' The watcher is emptied and given the ping item again so the next refresh is tracked.
        ' Controls are re-enabled, and the guide is shown if the ping found nothing.
        Ping_Watcher_Active = False 'This is a magic reference and should not be used to check to see if the Ping_watater is running
        Ping_Watcher.clear()
        Ping_Watcher.add(TX_Sched_ping_devices)
        Enable_When_COM(True)
        If COM_Manager.COM.Device_Found_Count = 0 Then
            No_Devices_Guide()
        End If
    End Sub
#End Region

#End Region

#Region " Shutdown "

    Protected Delegate Sub Pre_Shutdown_Delegate(ByVal Check_for_Mode_Override As Boolean)

    ''' <summary>
    ''' Entry point that can be called from any thread; the actual work always runs on the UI
    ''' thread.
    ''' </summary>
    Protected Sub Pre_Shutdown_Invoke(ByVal Check_for_Mode_Override As Boolean)
        If Me.InvokeRequired Then
            Static pre_shutdown_del As New Pre_Shutdown_Delegate(AddressOf Pre_Shutdown)
            BeginInvoke(pre_shutdown_del, Check_for_Mode_Override)
            Exit Sub
        End If
        Call Pre_Shutdown(Check_for_Mode_Override)
    End Sub

    ''' <summary>
    ''' With the mode check, valves are asked to close first; if a device is still found and windows
    ''' were shown, shutdown waits on those windows. Example: exiting with one valve window open
    ''' sets Waiting_For_Form, and setShutdown comes later from AllConfigForms_Closed_CB. If no
    ''' window was ever shown, setShutdown runs now.
    ''' </summary>
    Protected Sub Pre_Shutdown(ByVal Check_for_Mode_Override As Boolean)
        Disable_When_No_COM()
        If Check_for_Mode_Override AndAlso Close_Flags.Waiting_For_Form = False AndAlso Close_All_Valves() Then
            Close_Flags.Waiting_For_Form = Waiting_For_FormClosed(AddressOf ConfigForm_Closed_Invoke, AddressOf FormNotClosing_CB)
        End If
        If Close_Flags.Waiting_For_Form = False Then
            COM_Manager.setShutdown()
        End If
    End Sub

    ''' <summary>
    ''' Undoes a pending shutdown: COM_State returns to None, both window callbacks are detached and
    ''' the controls are re-enabled.
    ''' </summary>
    Protected Sub Undo_Shutdown()
        If Me.InvokeRequired Then
            Static undo_shutdown_del As New MethodInvoker(AddressOf Undo_Shutdown)
            BeginInvoke(undo_shutdown_del)
            Exit Sub
        End If
        Close_Flags.COM_State = Closing_COM_State_Enum.None
        Call Undo_Waiting_For_FormClosed(AddressOf ConfigForm_Closed_Invoke, AddressOf FormNotClosing_CB)
        Enable_When_COM(True)
    End Sub

    Protected Sub Shutdown()
        ' Removed so Application.Exit's FormClosing is not cancelled by the confirmation logic.
        RemoveHandler Me.FormClosing, AddressOf frmQuaveVikSetupMain_FormClosing
        Call ChangeAndPersistSettings()
        ' Cleared only after ChangeAndPersistSettings, which reads the dialog's last port.
        COM_Dialog = Nothing
        Close_Flags.COM_State = Closing_COM_State_Enum.Shutdown
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Modal. OK starts a new link and a ping, while cancel exits the application.
    ''' </summary>
    Protected Sub Reopen_COM()
        If COM_Dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Call Add_485_COM(New COM_485_Class(COM_Dialog.COM))
            Call ping_devices()
        Else
            Call Shutdown()
        End If
    End Sub

    Protected Sub ChangeAndPersistSettings()
        ' The port is stored only when the dialog, its COM object and a last-used port all exist;
        ' settings are saved either way.
        If IsNothing(COM_Dialog) = False AndAlso IsNothing(COM_Dialog.COM) = False AndAlso IsNothing(COM_Dialog.COM.Last_COM_Port_Used) = False Then
            My.Settings.Serial_Port = COM_Dialog.COM.Last_COM_Port_Used
        End If
        My.Settings.Save()
    End Sub
#End Region

#Region " Enable Controls "

    Public Delegate Sub enable_controls_delegate(ByVal enable As Boolean)

    ''' <summary>
    ''' Keeps the refresh button and the refresh menu item in step.
    ''' </summary>
    Public Sub enable_btnDiscover(Optional ByVal enable As Boolean = True)
        If Me.InvokeRequired Then
            Static enable_discover_del As New enable_controls_delegate(AddressOf enable_btnDiscover)
            BeginInvoke(enable_discover_del, enable)
            Exit Sub
        End If
        btnDiscover.Enabled = enable
        tsmiRefreshDeviceListing.Enabled = enable
    End Sub

    ''' <summary>
    ''' Switches every control that needs a live link. Download is also re-enabled separately when
    ''' the first row appears.
    ''' </summary>
    Protected Sub Enable_When_COM(Optional ByVal Enable As Boolean = True)
        If Me.InvokeRequired Then
            Static enable_when_com_del As New enable_controls_delegate(AddressOf Enable_When_COM)
            BeginInvoke(enable_when_com_del, Enable)
            Exit Sub
        End If
        enable_btnDiscover(Enable)
        tsmiConfigureValve.Enabled = Enable
        btnConfigure.Enabled = Enable
        tsmiDownloadValves.Enabled = Enable
        tsmiUploadValves.Enabled = Enable
        tsmiLoadFirmware.Enabled = Enable
    End Sub

    Protected Sub Disable_When_No_COM()
        Enable_When_COM(False)
    End Sub
#End Region

#Region " Device Listing "

    Public Delegate Sub List_Device_delegate(ByVal Ping_Device_ID As ID_types_e)

    ''' <summary>
    ''' The new key equals the current row count, so keys stay 0 to Count-1. The map entry is added
    ''' before the row because selecting the first row raises SelectedIndexChanged, which reads the
    ''' map. Example: with rows 0 and 1 present, device 9 gets key 2 and row 2.
    ''' </summary>
    Public Sub List_Device(ByVal Ping_Device_ID As ID_types_e)
        If Me.InvokeRequired Then
            Static list_device_del As New List_Device_delegate(AddressOf List_Device)
            BeginInvoke(list_device_del, Ping_Device_ID)
            Exit Sub
        End If
        Listed_Device_ID.Add(lbxDeviceListing.Items.Count, Ping_Device_ID)
        lbxDeviceListing.Items.Add(Datatypes.ID_Name_Text(Ping_Device_ID, COM_Manager.COM.All_Devices_Found))
        If lbxDeviceListing.Items.Count = 1 Then
            lbxDeviceListing.SelectedIndex = 0
            tsmiDownloadValves.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Restores and focuses a visible window. A window never shown opens 10 pixels down and right
    ''' of this form. A window shown before and hidden reopens where it was. The selected device's
    ''' valve must exist.
    ''' </summary>
    Protected Sub btnConfigure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigure.Click, tsmiConfigureValve.Click
        If lbxDeviceListing.SelectedIndex >= 0 Then
            Dim Device_ID As ID_types_e = Listed_Device_ID(lbxDeviceListing.SelectedIndex)
            With Configure_Valve(Device_ID)
                If .Visible Then
                    .WindowState = FormWindowState.Normal
                    .Focus()
                ElseIf .Has_Shown = False Then
                    .Show()
                    .SetDesktopLocation(DesktopLocation.X + 10, DesktopLocation.Y + 10)
                Else
                    .Show()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' For the firmware part number matched here, recalibration and the angle, override and return
    ''' controls are turned off; any other part number turns them back on. The "00000" format pads
    ''' the number to five digits before the text comparison.
    ''' </summary>
    Private Sub Config_GUI_Based_On_Valve(ByVal Selected_Device_ID As ID_types_e)
        If Configure_Valve(Selected_Device_ID).Software_PN.ToString("00000") = "16056" Then
            tsmiRecalibrate.Enabled = False
            Configure_Valve(Selected_Device_ID).Angle_Dir_Buttons_Enable_Disable(False)
            Configure_Valve(Selected_Device_ID).Angle_Set_Enable_Disable(False)
            Configure_Valve(Selected_Device_ID).Override_Button_Show_Hide(False)
            Configure_Valve(Selected_Device_ID).Return_2_RH_CB_Show_Hide(False)
            Exit Sub
        End If
        tsmiRecalibrate.Enabled = True
        Configure_Valve(Selected_Device_ID).Angle_Dir_Buttons_Enable_Disable(True)
        Configure_Valve(Selected_Device_ID).Angle_Set_Enable_Disable(True)
        Configure_Valve(Selected_Device_ID).Override_Button_Show_Hide(True)
        Configure_Valve(Selected_Device_ID).Return_2_RH_CB_Show_Hide(True)
    End Sub

    ''' <summary>
    ''' Shows the selected device's details and configure controls, or disables those controls when
    ''' nothing is selected.
    ''' </summary>
    Protected Sub lbxDeviceListing_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxDeviceListing.SelectedIndexChanged
        If lbxDeviceListing.Items.Count >= 1 AndAlso lbxDeviceListing.SelectedIndex >= 0 Then
            Dim Device_ID As ID_types_e = Listed_Device_ID(lbxDeviceListing.SelectedIndex)
            btnConfigure.Enabled = True
            tsmiConfigureValve.Enabled = True
            With Configure_Valve(Device_ID)
                Dim info As New Text.StringBuilder
                ' Example: Mfg_Week_Year 1234 and Serial_Number 56 give "Serial Number 12340056".
                info.AppendLine("Serial Number " & .Mfg_Week_Year.ToString("0000") & .Serial_Number.ToString("0000"))
                ' The "00000 " format pads to five digits and adds a trailing space, so 123 shows
                ' as "00123 ".
                info.AppendLine("Board PN " & .Board_PN.ToString("00000 ") & " Lot " & .Board_Lot.ToString)
                info.AppendLine("Valve PN " & .Valve_PN.ToString("00000") & .Valve_Suffix.ToString)
                info.AppendLine("Firmware H" & .Software_PN.ToString("00000") & .Software_Suffix.ToString)
                tbxDeviceInfo.Text = info.ToString
            End With
            Call Config_GUI_Based_On_Valve(Device_ID)
        Else
            tsmiConfigureValve.Enabled = False
            btnConfigure.Enabled = False
        End If
    End Sub
#End Region

#Region " Menu Items "

    Private Const Manual_filename As String = "H17640.pdf"
    ''' <summary>
    ''' The manual is looked for beside the executable.
    ''' </summary>
    Protected Manual_filepath As String = IO.Path.Combine(Application.StartupPath, Manual_filename)

    Protected TX_Sched_Item_Download As TX_Sched_Item_Download_to_Datum_Array_Class
    Private dumpfpath As String
    Protected UploadValves_filepath As String = Nothing
    Private UploadValves_changed As Boolean
    ''' <summary>
    ''' One loader dialog is created up front and reused for every firmware load.
    ''' </summary>
    Private loader_gui As New Firmware_Loader(My.Settings.firmware_dir, Nothing, Nothing)
    Private TX_Cmd_Sched_Item As TX_Sched_Item_Send_Once_Class

    Protected Sub MenuItems_Init()
        If IO.File.Exists(Manual_filepath) Then
            tsmiManual.Enabled = True
        End If
        tsmiEnableStats.Checked = My.Settings.Enable_Stats
    End Sub

    ''' <summary>
    ''' Runs the same handshake as exit, but ReopenCOM makes finish_485_Dispose show the port dialog
    ''' instead of exiting.
    ''' </summary>
    Protected Sub tsmiOpenCOMPort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiOpenCOMPort.Click
        Close_Flags.COM_State = Closing_COM_State_Enum.ReopenCOM
        Call Pre_Shutdown(True)
    End Sub

    Protected Sub tsmiRefreshDeviceListing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscover.Click, tsmiRefreshDeviceListing.Click
        ' Set before Close_Hidden_Valves so that removing rows does not bring up the no-devices
        ' guide.
        Ping_Watcher_Active = True
        Call Close_Hidden_Valves()
        Call ping_devices()
    End Sub

    Protected Sub tsmiExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiExit.Click
        ' Raises FormClosing with UserClosing, which goes through the exit confirmation.
        Close()
    End Sub

    Protected Sub tsmiAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAbout.Click
        Common_App.Show_About_Box()
    End Sub

    Protected Sub tsmiManual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiManual.Click
        Process.Start(Manual_filepath)
    End Sub

    Private Sub tsmiEnableStats_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiEnableStats.CheckedChanged
        ' Attaches or detaches the statistics handlers now and saves the choice for the next
        ' start.
        Dim enable_stats As Boolean = tsmiEnableStats.Checked
        Call Manage_PC_RX(enable_stats)
        My.Settings.Enable_Stats = enable_stats
    End Sub
#End Region

#Region " Download / Upload Valves "

    ''' <summary>
    ''' The menu item stays disabled while the download runs and is re-enabled on every exit path.
    ''' The dump file is written for every found device.
    ''' </summary>
    Protected Sub tsmiDownloadValves_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiDownloadValves.Click
        tsmiDownloadValves.Enabled = False
        If COM_Manager.COM.Device_Found_Count > 0 Then
            Dim dlg As New SaveFileDialog
            Dim dump_file As WriteDumpFile_v1
            With dlg
                If My.Settings.dmp_dir <> "" Then
                    .InitialDirectory = My.Settings.dmp_dir
                End If
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = "dmp"
                .Filter = "Dump Files|*.dmp"
                .ValidateNames = True
                .OverwritePrompt = True
                .Title = "Save Dump file as..."
            End With
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                My.Settings.dmp_dir = IO.Path.GetDirectoryName(dlg.FileName)
                Dim open_errmsg As String = ""
                dump_file = New WriteDumpFile_v1(dlg.FileName, COM_Manager.COM.All_Devices_Found)
                If dump_file.open(open_errmsg) = False Then
                    MsgBox(open_errmsg, MsgBoxStyle.Exclamation, "Error opening file """ & dlg.FileName & """ for writing")
                    tsmiDownloadValves.Enabled = True
                    Exit Sub
                End If
                Dim NVM_Arr As NVM_List() = DumpRoutines.AllocMultiNVMArr()
                Dim write_errmsg As String
                ' Each array slot matches a device ID. Slots for found devices take that valve's
                ' NVM; the rest keep what AllocMultiNVMArr gave them. A found device is expected
                ' to have a valve object.
                For index As Integer = 0 To NVM_Arr.GetUpperBound(0)
                    If COM_Manager.COM.Device_Found(CType(CByte(index), ID_types_e)) Then
                        NVM_Arr(index) = Configure_Valve(index).NVM
                    End If
                Next
                write_errmsg = ""
                If dump_file.write(NVM_Arr, write_errmsg) = False Then
                    MsgBox(write_errmsg, MsgBoxStyle.Exclamation, "Error writing Dmp file """ & dlg.FileName & """")
                End If
            End If
        End If
        tsmiDownloadValves.Enabled = True
    End Sub

    ''' <summary>
    ''' Only version 2 dump files are accepted, and only when their devices match the network. The
    ''' upload then runs in the background: on a successful start the menu stays disabled until the
    ''' error or success callback re-enables it.
    ''' </summary>
    Protected Sub tsmiUploadValves_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiUploadValves.Click
        Dim dlg As OpenFileDialog
        Dim dump_file As ReadDumpFile_v2Class
        Dim open_errmsg As String
        Dim file_version As UInteger
        If COM_Manager.COM.Device_Found_Count > 0 Then
            tsmiUploadValves.Enabled = False
            dlg = New OpenFileDialog
            With dlg
                If My.Settings.dmp_dir <> "" Then
                    .InitialDirectory = My.Settings.dmp_dir
                End If
                .AddExtension = True
                .CheckPathExists = True
                .CheckFileExists = True
                .DefaultExt = "dmp"
                .Filter = "Dump Files|*.dmp"
                .ValidateNames = True
                .Title = "Load Dump file..."
            End With
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                My.Settings.dmp_dir = IO.Path.GetDirectoryName(dlg.FileName)
                open_errmsg = ""
                Dim read_file As ReadDumpFileClass = ReadDumpFileClass.openDumpFile(dlg.FileName, file_version, open_errmsg)
                If IsNothing(read_file) Then
                    MsgBox(open_errmsg, MsgBoxStyle.Exclamation, "Error opening file """ & dlg.FileName & """ for reading")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
                If file_version = 1 Then
                    MsgBox("DMP file version 1 not supported.  Only version 2 is supported", MsgBoxStyle.Exclamation, "Error opening file """ & dlg.FileName & """ for reading")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
                If file_version <> 2 Then
                    MsgBox("DMP file version " & file_version.ToString & " not supported", MsgBoxStyle.Exclamation, "Error opening file """ & dlg.FileName & """ for reading")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
                If DumpRoutines.file_vs_network(read_file.Devices_Available, COM_Manager.COM.All_Devices_Found, open_errmsg) = False Then
                    MsgBox(open_errmsg, MsgBoxStyle.Exclamation, "Error uploading Dmp file """ & dlg.FileName & """")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
                ' The version has already been checked to be 2 at this point, so the reader is
                ' expected to be the v2 class.
                dump_file = CType(read_file, ReadDumpFile_v2Class)
                Dim NVM_Arr As NVM_List() = DumpRoutines.AllocMultiNVMArr()
                Dim Write_Enable As Boolean()()
                Dim read_errmsg As String
                ' Starts from each found valve's current NVM. The file read then fills this array
                ' and sets Write_Enable to mark what gets written.
                For index As Integer = 0 To NVM_Arr.GetUpperBound(0)
                    If COM_Manager.COM.Device_Found(CType(CByte(index), ID_types_e)) Then
                        NVM_Arr(index) = Configure_Valve(index).NVM
                    End If
                Next
                Write_Enable = DumpRoutines.AllocDevWriteEnArr()
                read_errmsg = ""
                If dump_file.read(NVM_Arr, Write_Enable, read_errmsg, UploadValves_changed) = False Then
                    MsgBox(read_errmsg, MsgBoxStyle.Exclamation, "Error reading Dmp file """ & dlg.FileName & """")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
                UploadValves_filepath = dlg.FileName
                If New UploadValvesClass(COM_Manager, COM_Manager.COM.All_Devices_Found, AddressOf tsmiUploadValves_Error, AddressOf tsmiUploadValves_Success).start(NVM_Arr, Write_Enable, read_errmsg) = False Then
                    MsgBox(read_errmsg, MsgBoxStyle.Exclamation, "Error uploading DMP file """ & UploadValves_filepath & """")
                    tsmiUploadValves.Enabled = True
                    Exit Sub
                End If
            Else
                tsmiUploadValves.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses Invoke, not BeginInvoke, so the calling thread waits until the error message box is
    ''' dismissed.
    ''' </summary>
    Protected Sub tsmiUploadValves_Error(ByVal upload As UploadValvesClass)
        If Me.InvokeRequired Then
            Static upload_error_del As New UploadValvesDelegate(AddressOf tsmiUploadValves_Error)
            Invoke(upload_error_del, upload)
            Exit Sub
        End If
        MsgBox(upload.ErrorMessage, MsgBoxStyle.Exclamation, "Error uploading DMP file """ & UploadValves_filepath & """")
        tsmiUploadValves.Enabled = True
    End Sub

    Protected Sub tsmiUploadValves_Success(ByVal upload As UploadValvesClass)
        ' Also uses Invoke; the only work is re-enabling the upload menu item.
        If Me.InvokeRequired Then
            Static upload_success_del As New UploadValvesDelegate(AddressOf tsmiUploadValves_Success)
            Invoke(upload_success_del, upload)
            Exit Sub
        End If
        tsmiUploadValves.Enabled = True
    End Sub
#End Region

#Region " Recalibrate "

    ''' <summary>
    ''' Brings up the selected valve's window the same way Configure does, then starts recalibration
    ''' on it.
    ''' </summary>
    Protected Sub tsmiRecalibrate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiRecalibrate.Click
        If lbxDeviceListing.SelectedIndex >= 0 Then
            Dim Device_ID As ID_types_e = Listed_Device_ID(lbxDeviceListing.SelectedIndex)
            With Configure_Valve(Device_ID)
                If .Visible Then
                    .WindowState = FormWindowState.Normal
                    .Focus()
                ElseIf .Has_Shown = False Then
                    .Show()
                    .SetDesktopLocation(DesktopLocation.X + 10, DesktopLocation.Y + 10)
                Else
                    .Show()
                End If
                .Recalibrate_Valve()
            End With
        End If
    End Sub
#End Region

#Region " Load Firmware "

    Protected Sub tsmiLoadFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiLoadFirmware.Click
        ' Undefined means no device was found. With exactly one device, it ends as that device's ID.
        ' Only IDs 1 to 13 are scanned.
        Dim Device_ID As ID_types_e = ID_types_e.Undefined
        Dim Device_Count As UInteger = 0
        Dim Mode_Overridden As Boolean = False
        ' After the loop, Device_Count is the number of found devices and Device_ID is the last
        ' one seen. Mode_Overridden is set if any found valve has its mode override set.
        For ID As ID_types_e = CType(1, ID_types_e) To CType(13, ID_types_e)
            If COM_Manager.COM.Device_Found(ID) Then
                Device_ID = ID
                Device_Count += 1UI
                If IsNothing(Configure_Valve(ID)) = False AndAlso Configure_Valve(ID).Is_RS485_Mode_Ovrd_Set() Then
                    Mode_Overridden = True
                End If
            End If
        Next
        If Device_Count > 1 Then
            MessageBox.Show("No support for multiple devices on network." & vbCrLf & vbCrLf & "Disconnect all but one device and click the refresh button then retry", "Error Loading Firmware", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Mode_Overridden Then
            MessageBox.Show("Firmware loading cannot be performed when mode is overridden" & vbCrLf & vbCrLf & "Please set each valve's ""Vehicle Control"" back to ""Cab control"" and try again", "Mode is Overridden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Proceeds when a device was found, or when the user did not answer No to loading with
        ' none.
        If Device_Count <> 0 OrElse MessageBox.Show("No devices detected on network, try to load anyway?", "Proceed Loading Firmware", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.No Then
            If Device_ID = ID_types_e.Undefined Then
                loader_gui.clear_device()
            Else
                loader_gui.set_device(Device_ID)
            End If
            loader_gui.COM_485 = COM_Manager
            loader_gui.Desktop_X = DesktopLocation.X + 10
            loader_gui.Desktop_Y = DesktopLocation.Y + 10
            ' COM_Closing is detached and COM_State set to Loading_Firmware, so the loader can
            ' close the link without starting the reopen handshake.
            Call Manage_COM_Manager_Handlers(False)
            Close_Flags.COM_State = Closing_COM_State_Enum.Loading_Firmware
            Dim result As Windows.Forms.DialogResult = loader_gui.ShowDialog(Me)
            ' COM_State is reset only if nothing else changed it while the dialog was open.
            If Close_Flags.COM_State = Closing_COM_State_Enum.Loading_Firmware Then
                Close_Flags.COM_State = Closing_COM_State_Enum.None
            End If
            If result = Windows.Forms.DialogResult.OK Then
                My.Settings.firmware_dir = loader_gui.DirPath
            End If
            If loader_gui.COM_Reopened Then
                Call Manage_COM_Manager_Handlers(True)
            Else
                ' The loader left the link closed, so the normal close handling is run by hand
                ' with reason Open. With state None this becomes ReopenCOM and leads to the port
                ' dialog.
                Call COM_Closed_Invoke(COM_Close_Reason_Enum.Open, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detaches every link handler, then on the UI thread clears all valves and disables the
    ''' controls. It neither drops the manager nor changes Close_Flags.
    ''' </summary>
    Public Sub Loader_Ignore_485_COM()
        Call Manage_COM_Manager_Handlers(False)
        Call Manage_COM_Handlers(False)
        Call Manage_PC_RX(False)
        Static ignore_finish_del As New MethodInvoker(AddressOf Loader_Ignore_485_COM_Finish)
        BeginInvoke(ignore_finish_del)
    End Sub

    Public Sub Loader_Ignore_485_COM_Finish()
        Clear_All_Valves()
        Disable_When_No_COM()
    End Sub
#End Region

End Class
