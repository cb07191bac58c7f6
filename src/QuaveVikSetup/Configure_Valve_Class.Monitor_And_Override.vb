Imports SellaLia

Partial Public Class Configure_Valve_Class
  Inherits System.Windows.Forms.Form

  Protected WithEvents Standard_RH As SWord_F_Datum
  Protected WithEvents Raised_Height_Rel As SWord_F_Datum
  Protected WithEvents Lowered_Height_Rel As SWord_F_Datum
  Protected WithEvents Raised_Height_Abs As SWord_F_Datum
  Protected WithEvents Lowered_Height_Abs As SWord_F_Datum
  Protected WithEvents Angle_Direction As UByte_Datum
  Protected WithEvents EnableRet2RH As Bool_Byte_Datum

#Region "Fault Code Monitor"

  Protected Sub Draw_Arrow_Outline(ByVal graphicshandle As Graphics, ByVal Mode As Height_Enum)


    Dim points As PointF()

    Select Case Mode
      Case Height_Enum.Up
        points = up_arrow_points

      Case Height_Enum.Level
        points = middle_points

      Case Height_Enum.Down
        points = down_arrow_points

      Case Else

        ' Only Up, Level and Down have point sets.
        Throw New ApplicationException("Unrecognized Mode in Fill_Arrow()")

    End Select

    graphicshandle.DrawLines(ArrowPen, points)


  End Sub


  ''' <summary>
  ''' The shapes stack vertically from Center_Top: the up arrow covers 0 to 77, the middle box 95 to
  ''' 134 and the down arrow 154 to 231, times Scale. Each shape is 76*Scale wide. Each array
  ''' repeats its first point so that DrawLines closes the outline. Example: with Scale 0.5 the
  ''' whole figure is 38 wide and 115.5 high.
  ''' </summary>
  Protected Sub Calculate_Points(ByVal Center_Top As PointF, ByVal Scale As Double, ByRef up_arrow As PointF(), ByRef middle As PointF(), ByRef down_arrow As PointF())

    up_arrow = New PointF() {New PointF(Center_Top.X, Center_Top.Y),
                              New PointF(Center_Top.X + CSng(38 * Scale), Center_Top.Y + CSng(38 * Scale)),
                              New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(38 * Scale)),
                              New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(77 * Scale)),
                              New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(77 * Scale)),
                              New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(38 * Scale)),
                              New PointF(Center_Top.X - CSng(38 * Scale), Center_Top.Y + CSng(38 * Scale)),
                              New PointF(Center_Top.X, Center_Top.Y)}

    middle = New PointF() {New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(95 * Scale)),
                            New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(95 * Scale)),
                            New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(134 * Scale)),
                            New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(134 * Scale)),
                            New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(95 * Scale))}

    down_arrow = New PointF() {New PointF(Center_Top.X, Center_Top.Y + CSng(231 * Scale)),
                               New PointF(Center_Top.X - CSng(38 * Scale), Center_Top.Y + CSng(193 * Scale)),
                               New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(193 * Scale)),
                               New PointF(Center_Top.X - CSng(19 * Scale), Center_Top.Y + CSng(154 * Scale)),
                               New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(154 * Scale)),
                               New PointF(Center_Top.X + CSng(19 * Scale), Center_Top.Y + CSng(193 * Scale)),
                               New PointF(Center_Top.X + CSng(38 * Scale), Center_Top.Y + CSng(193 * Scale)),
                               New PointF(Center_Top.X, Center_Top.Y + CSng(231 * Scale))}


  End Sub

  Public Sub Display_tpFaultCodes(ByVal Next_Message As SV_Process_Packet_Message)
    ' This function updates the contents of the Active Fault Code list box and updates
    ' the Fault code Description text box if a fault code is selected .

    Static Previous_Active_Faultcodes As UInt16 = 0

    With Next_Message

      ' The list is rebuilt only when the fault bitmask changes. Because the saved value starts at
      ' 0, an all-clear first packet changes nothing.
      If Previous_Active_Faultcodes <> .Fault_Codes.Value Then

        Previous_Active_Faultcodes = .Fault_Codes.Value

        Dim FC As Faultcodes_Enum = Nothing

        Dim last_selected As Boolean = False
        Dim reselected As Boolean = False


        If lbActive_Fault_Codes.Items.Count > 0 AndAlso lbActive_Fault_Codes.SelectedIndex <> -1 Then

          'keep last faultcode selected

          FC = Index_to_Faultcodes_Dict(lbActive_Fault_Codes.SelectedIndex)
          last_selected = True

        End If

        lbActive_Fault_Codes.Items.Clear()

        ' The dictionary maps list positions to codes, because the list shows only enum names. It
        ' must be rebuilt in step with Items.
        Index_to_Faultcodes_Dict.Clear()

        If .Fault_Codes.Value <> 0 Then

          ' there are fault codes that are present

          For Each F In [Enum].GetValues(GetType(Faultcodes_Enum))

            Dim fc1 As Faultcodes_Enum = F

            ' Entries are added in enum declaration order, so a code's position can shift as other
            ' codes come and go.
            If .Fault_Codes.is_set(fc1) = True Then

              'The Fault Code is Present 

              Dim new_index As Integer

              new_index = lbActive_Fault_Codes.Items.Count

              Index_to_Faultcodes_Dict.Add(new_index, fc1)

              lbActive_Fault_Codes.Items.Add([Enum].GetName(GetType(Faultcodes_Enum), fc1))

              If last_selected = True AndAlso fc1 = FC Then

                'keep last faultcode selected
                lbActive_Fault_Codes.SelectedIndex = new_index

                reselected = True

              End If

            End If

          Next

          If last_selected = True Then
            If reselected = False Then

              'selected fault code is no longer active
              lbActive_Fault_Codes.SelectedIndex = -1

              DrawHelp(tbxFC_Description)

            End If

          Else
            DrawHelp(tbxFC_Description)
          End If


        Else ' there are no fault codes present

          tbxFC_Description.Clear()

        End If


      End If

    End With


  End Sub

  Protected Sub lbActive_Fault_Codes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbActive_Fault_Codes.SelectedIndexChanged

    If lbActive_Fault_Codes.SelectedIndex <> -1 Then

      Dim FC As Faultcodes_Enum = Index_to_Faultcodes_Dict(lbActive_Fault_Codes.SelectedIndex)

      With Last_PP_Message.Fault_Codes

        Redraw(FC, tbxFC_Description)

      End With

    Else
      tbxFC_Description.Clear()

    End If

  End Sub

  Public Sub Redraw(ByVal FaultCode As Faultcodes_Enum, ByVal rtbxControl As System.Windows.Forms.RichTextBox)

    Dim FC_Info As FaultCode_Info_Class = Fault_Codes_Class.FaultCodeDescriptions(FaultCode)

    With rtbxControl

      .Clear()
      .SelectionAlignment = HorizontalAlignment.Center
      ' SelectionFont and SelectionAlignment apply to the text appended next, so they must be set
      ' before each AppendText.
      .SelectionFont = New Font("Microsoft Sans Serif", 12, FontStyle.Underline)
      .AppendText(FC_Info.Title & vbCrLf)

      .SelectionAlignment = HorizontalAlignment.Left
      .SelectionFont = New Font("Microsoft Sans Serif", 10)
      .AppendText(vbCrLf + vbTab + FC_Info.Description)

    End With

  End Sub

  Public Sub DrawHelp(ByVal rtbxControl As System.Windows.Forms.RichTextBox)
    'populate the Fault Code Description panel with the Help string
    With rtbxControl

      .Clear()
      .SelectionAlignment = HorizontalAlignment.Center
      .SelectionFont = New Font("Arial", 12)
      .AppendText(vbCrLf & vbCrLf & vbCrLf & "Select an active fault code above to view it's description.")

    End With

  End Sub

  Public Sub Update_Display_Invoke(ByVal SI As ISI_Finished, ByVal Message As ISV_Message)
    Static Monitor_Process_Packet_Result As IAsyncResult = Nothing

    If IsNothing(Monitor_Process_Packet_Result) OrElse Monitor_Process_Packet_Result.IsCompleted = True Then

      Static update_display_del As New Window_Control_Routines.Process_Packet_Compare_Delegate(AddressOf Update_Display)

      ' A packet is dropped if the previous update has not finished. Last_PP_Message is read here,
      ' on the calling thread, as the previous message.
      Monitor_Process_Packet_Result = BeginInvoke(update_display_del, DirectCast(Message, SV_Process_Packet_Message), Last_PP_Message)

    End If

  End Sub

  Public Sub Update_Display(ByVal Next_Message As SV_Process_Packet_Message, ByVal Prev_Message As SV_Process_Packet_Message)

    'called when a new process packet message is received 

    Display_Monitor(Next_Message, Prev_Message)

    ' The fault code list is only refreshed while its tab is showing. tpcMain_SelectedIndexChanged
    ' catches up when the tab is opened.
    If tpcMain.SelectedIndex = tpcMain.TabPages.IndexOf(tpFaultCodes) Then

      'need to display these values
      If lbActive_Fault_Codes.SelectedIndex = -1 AndAlso lbActive_Fault_Codes.Items.Count > 0 Then
        'Select first entry in list if none are selected
        lbActive_Fault_Codes.SelectedIndex = 0

      End If

      Display_tpFaultCodes(Next_Message)

    End If

    If IsNothing(Last_PP_Message) = True Then
      ' The first packet creates a copy. Later packets are copied into the same object, so
      ' references to Last_PP_Message keep seeing the latest values.
      Last_PP_Message = New SV_Process_Packet_Message(Next_Message)
    Else
      'copy messages
      Last_PP_Message.Copy_Packet_From(Next_Message)

    End If

  End Sub

  Protected Sub Display_Monitor(ByVal Next_Message As SV_Process_Packet_Message, ByVal Prev_Message As SV_Process_Packet_Message)
    ' Fills the monitor panel. Without a previous packet (first packet, tab change) every field is
    ' rewritten; otherwise a text is only rewritten when its value changed.
    Dim all As Boolean = IsNothing(Prev_Message)
    Dim next_height As Height_Enum = Height_Enum.Level

    With Next_Message

      Update_Flag_Field(tindEngineRunning, .Control_Flags.engine_running)
      Update_Flag_Field(tindRaiseSwitch, .Control_Flags.raise_input)
      Update_Flag_Field(tindDumpSwitch, .Control_Flags.dump_input)
      Update_Flag_Field(tindFault, .Fault_Codes.Value <> 0)

      update_text_On_Change(all OrElse .Speed_State <> Prev_Message.Speed_State, tbxSpeed_State, .Speed_State.ToString)
      update_text_On_Change(all OrElse .Valve_Voltage.Value <> Prev_Message.Valve_Voltage.Value, tbxVpow, .Valve_Voltage.Voltage.ToString("F1"))
      update_text_On_Change(all OrElse .Lever_Angle <> Prev_Message.Lever_Angle, tbxLeverAngle, .Lever_Angle.ToString("F1"))
      update_text_On_Change(all OrElse .Current_Mode <> Prev_Message.Current_Mode, tbxCurrentMode, .Current_Mode.ToString)

      'mode overridden by the 485 datalink or by J1939
      Update_Flag_Field(tbxModeOvrdDatalink, .Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.RS485)
      Update_Flag_Field(tbxModeOvrdJ1939, .Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.J1939)

      'the arrows show the valve filling (up), exhausting (down) or holding (level)
      If .Current_Status.Valve_Filling Then
        next_height = Height_Enum.Up
      ElseIf .Current_Status.Valve_Exhausting Then
        next_height = Height_Enum.Down
      End If

    End With

    If all OrElse next_height <> Next_Height_Current Then
      Next_Height_Current = next_height
      gbValve_Operation.Invalidate()
    End If

  End Sub

#End Region

#Region "Service Tool Status"

  Protected Sub tpcMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tpcMain.SelectedIndexChanged

    If IsNothing(Last_PP_Message) = False Then
      Update_Display(Last_PP_Message, Nothing)
    End If

  End Sub


#End Region

#Region "Panel Resize"

  ''' <summary>
  ''' Example: a 900x600 client area, a 250 wide pnlMonitor and a 22 high status strip give 650x578.
  ''' With a 600x620 minimum, the width is above the minimum, so the height is raised to 620 and the
  ''' result is 650x620. When both sizes are at or below the minimum, the control is left unchanged.
  ''' </summary>
  Protected Sub Configure_Valve_Class_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    'resize the Main tab control to work with a variable window size

    If tpcMain_Minimum_Size.Width <> 0 Then

      Dim new_size As Size

      new_size.Width = Me.ClientSize.Width - pnlMonitor.Width
      new_size.Height = Me.ClientSize.Height - Me.StatusStrip1.Height

      With tpcMain_Minimum_Size

        If new_size.Width > tpcMain_Minimum_Size.Width Then

          'keep the height from dropping below the minimum height.
          If new_size.Height < tpcMain_Minimum_Size.Height Then

            new_size.Height = tpcMain_Minimum_Size.Height

          End If

          tpcMain.Size = new_size

        ElseIf new_size.Height > tpcMain_Minimum_Size.Height Then

          'keep the width from dropping below the minimum width.
          If new_size.Width < tpcMain_Minimum_Size.Width Then

            new_size.Width = tpcMain_Minimum_Size.Width

          End If

          tpcMain.Size = new_size

        End If

      End With

    End If

  End Sub

#End Region

#Region "Cab Control Manual Mode"

#Region "Cab Control Mode"
  Protected Sub Mode_Override_Init(ByVal ID As ID_types_e)
    ' The mode and exit-mode commands and their send-once items, and the dialog that takes the
    ' valve back to cab control.
    Set_Req_System_Mode_Packet = New SV_Command_Message(ID, Protocol_Option_Bits_e.Immediate_Response, cmnd_type_e.MODE)
    TXSI_Set_Req_System_Mode = New TX_Sched_Item_Send_Once_Class(Set_Req_System_Mode_Packet)

    Exit_System_Mode_Packet = New SV_Command_Message(ID, Protocol_Option_Bits_e.Immediate_Response, cmnd_type_e.EXIT_MODE)
    TXSI_Exit_System_Mode = New TX_Sched_Item_Send_Once_Class(Exit_System_Mode_Packet)

    Undo_Mode_Override = New Undo_Mode_Ovrd_Form(SI_Continuous, TXSI_Exit_System_Mode)

    cab_control_mode = Cab_Control_Enum.Normal
  End Sub

  Protected Sub allow_mode_override(ByVal enable As Boolean)
    gbCabControl.Enabled = enable
  End Sub

  ''' <summary>
  ''' Any state other than Normal goes to ExitMode, including one that is still part-way into an
  ''' override.
  ''' </summary>
  Public Sub Set_Mode_Normal()

    If cab_control_mode <> Cab_Control_Enum.Normal Then

      'we're currently overriding the cab control states, need to get out of it

      cab_control_mode = Cab_Control_Enum.ExitMode

    End If

  End Sub

  Public Function Is_Mode_Override_Set() As Boolean

    Return cab_control_mode <> Cab_Control_Enum.Normal

  End Function

  ''' <summary>
  ''' Only leaves Normal. The next packet checks whether the current mode can be taken over.
  ''' </summary>
  Public Sub Set_Mode_Override()

    ' A new override is to be undone again on close.
    Close_Flags.Processed_Mode_Override = False

    If cab_control_mode = Cab_Control_Enum.Normal Then

      cab_control_mode = Cab_Control_Enum.GetCurrentMode

    End If


  End Sub

  Public Sub Command_Mode_Override(ByVal next_mode As System_Status_e)

    ' The preset box stays disabled until the next Overridden packet re-enables it, even when the
    ' mode is unchanged and nothing is sent.
    gbMoveToPreset.Enabled = False

    ' A new send is only triggered when the requested mode differs from the last commanded one.
    If Set_Req_System_Mode_Packet.command_mode.mode <> next_mode Then
      Set_Req_System_Mode_Packet.command_mode.mode = next_mode

      cab_control_mode = Cab_Control_Enum.SendMode


    End If

  End Sub

  Protected Function Clear_Mode_Override() As Progress_Enum

    Undo_Mode_Override.COM_485 = COM_Manager

    If Undo_Mode_Override.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then

      'Undo_Mode_Override was closed because of communications failure or else the user
      'pressed ESC or clicked the red X

      Select Case Undo_Mode_Override.Close_Reason

        Case Close_Reason_Enum.COM_Disconnect
          'the Undo_Mode_Override window detected that communication was dropped.
          'we're going to need to close the Configure_Valve Window

          Close_Flags.Reason = Close_Reason_Enum.COM_Disconnect

          GoTo close_window_Checkpoint

        Case Close_Reason_Enum.Timeout
          'the Undo_Mode_Override window detected a status packet timeout due to lack of communication.

          Close_Flags.Reason = Close_Reason_Enum.Timeout

          GoTo close_window_Checkpoint

        Case Else

          'user pressed ESC or Clicked on red X
          Clear_Mode_Override = Progress_Enum.Cancelled

          GoTo Mode_Override_Exit


      End Select


    Else

      ' Processed_Mode_Override is set on the OK path and on the lost-communication path, but not
      ' when the user cancels.
      Close_Flags.Processed_Mode_Override = True


      Clear_Mode_Override = Progress_Enum.Ok

      GoTo Mode_Override_Exit


    End If


' Reached only when the undo dialog was closed by COM_Disconnect or Timeout.
close_window_Checkpoint:


    Dim msg_text As String


    msg_text = "Lost communication to """ & Datatypes.ID_Name_Text(Device_ID) & """ while Cab control was overridden." & vbCrLf & vbCrLf & _
               "Before operating vehicle:" & vbCrLf & _
               "1. Turn off ignition to vehicle" & _
               vbCrLf & vbTab & "OR" & _
               vbCrLf & "2. Reconnect communications to valve and then switch" & _
               vbCrLf & "   valve from 'Override' to 'Normal' cab control" & _
               vbCrLf & vbCrLf & "Reason for lost communication: " & Close_Flags.Reason.ToString

    MessageBox.Show(Me, msg_text, "Caution: Lost communication to """ & _
                    Datatypes.ID_Name_Text(Device_ID) & """ valve!", MessageBoxButtons.OK, MessageBoxIcon.Warning)


    Close_Flags.Processed_Mode_Override = True

    ' The close is queued instead of called directly, so it runs after this handler and the dialog
    ' code have returned.
    BeginInvoke(Close_del)

    'configure valve window is closing

    Clear_Mode_Override = Progress_Enum.Failed

Mode_Override_Exit:


  End Function

  Protected Sub rbCabControlNormal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbCabControlNormal.CheckedChanged
    'User Clicked on the radio button, the Checked variable is already set for the new state (i.e. True = Normal, False = Override)

    If rbCabControlNormal.Checked = True Then

      'Change the Cab Control radio button to indicate Normal mode
      If Is_Mode_Override_Set() = True Then

        Clear_Mode_Override()
      End If

    Else

      Set_Mode_Override()

    End If

  End Sub

  ''' <summary>
  ''' Override can only start from one of the three resting positions.
  ''' </summary>
  Protected Function IsValidControl_Mode(ByVal mode As System_Status_e) As Boolean

    Select Case mode
      Case System_Status_e.Dead_Lowered
        'the valve is resting at its lowered position

        IsValidControl_Mode = True

      Case System_Status_e.Dead_Standard
        'the valve is resting at its standard position

        IsValidControl_Mode = True

      Case System_Status_e.Dead_Raised
        'the valve is resting at its raised position

        IsValidControl_Mode = True

      Case Else
        Return False

    End Select


  End Function

  ' 1 - Normal

  ' 2 - GetCurrentMode
  '       Read the current operating mode
  '       if current valve status doesn't allow issuing the command mode
  '           then goto step 6
  '       else
  '           goto step 3

  ' 3 - SendMode
  '       send the command mode

  ' 4 - Commanded Mode
  '       wait for the command mode to take effect 
  '       if mode changeover to command mode is complete
  '           then goto step 5
  '       else if we haven't given up after 3 attempts
  '           then loop
  '       else goto step 6

  ' 5 - Overriden
  '       Read the Status bit, 
  '       if status bit says cab control override then == success
  '       else goto step 6

  '6 - Normal
  '    Operating mode is now set to normal cab control.
  '    Force the Cab Control Radio Button to Normal.
  '    Turn off the MoveTo Preset Control Box.

  Protected Sub MoveTo_Monitor_Invoke(ByVal SI As ISI_Finished, ByVal Message As ISV_Message)

    ' The delegate is created once. Unlike Update_Display_Invoke, every packet is queued here, so
    ' no state step is skipped.
    Static manage_override_del As New Window_Control_Routines.Process_Packet_Monitor_Delegate(AddressOf Manage_Mode_Override)

    BeginInvoke(manage_override_del, DirectCast(Message, SV_Process_Packet_Message))

  End Sub

  ''' <summary>
  ''' Runs on the UI thread once per status packet and advances cab_control_mode by at most one
  ''' step. Set_Mode_Override and Set_Mode_Normal only change the state; the actual sends happen
  ''' here on later packets.
  ''' </summary>
  Protected Sub Manage_Mode_Override(ByVal Next_Message As SV_Process_Packet_Message)

    Static static_wait_count As UInt16

    Dim can_mode_override As Boolean

    With Next_Message

      ' Override is only offered while Speed_State is valid and stopped.
      can_mode_override = .Speed_State.valid = True AndAlso .Speed_State.Value = speed_state_e.stopped

      Select Case cab_control_mode

        Case Cab_Control_Enum.Normal

          can_mode_override = can_mode_override AndAlso IsValidControl_Mode(.Current_Mode.Status)

          ' An override already active on the valve is adopted as is, with its current status as
          ' the commanded mode, rather than being sent again.
          If can_mode_override AndAlso .Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.Cab_Control Then

            'Since the current operating mode is already in cab control override just monitor it

            Set_Req_System_Mode_Packet.command_mode.mode = Next_Message.Current_Mode.Status
            cab_control_mode = Cab_Control_Enum.CommandedMode
            allow_mode_override(False)

          Else

            ' Reached only while the state is Normal, so checking rbCabControlNormal in the
            ' callback does not open the undo dialog.
            CabControlNormal_CB(can_mode_override)

          End If

        Case Cab_Control_Enum.GetCurrentMode

          can_mode_override = can_mode_override AndAlso IsValidControl_Mode(.Current_Mode.Status)
          allow_mode_override(False)

          If can_mode_override Then

            'command the current operating mode as the override mode

            Set_Req_System_Mode_Packet.command_mode.mode = Next_Message.Current_Mode.Status

            cab_control_mode = Cab_Control_Enum.SendMode

          Else

            ' Back in Normal, the next packet calls CabControlNormal_CB, which puts the radio
            ' buttons back to Normal.
            cab_control_mode = Cab_Control_Enum.Normal

          End If


        Case Cab_Control_Enum.SendMode

          ' The wait count restarts with every send, so each commanded mode gets its own retry
          ' window.
          static_wait_count = 0


          COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Set_Req_System_Mode)

          cab_control_mode = Cab_Control_Enum.CommandedMode

        Case Cab_Control_Enum.CommandedMode

          'the command mode command may or may not be in effect at this time
          'static_wait_count = number of status checks before we give up

          If .Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.Cab_Control AndAlso _
             .Current_Mode.Status = Set_Req_System_Mode_Packet.command_mode.mode Then


            'cab control mode was successfully overriden and the current control mode is what was commanded

            cab_control_mode = Cab_Control_Enum.Overridden

          ElseIf static_wait_count > 2 Then

            ' The counter goes 0, 1, 2, 3 on unmatched packets, so the attempt is dropped on the
            ' fourth packet that still does not match.
            cab_control_mode = Cab_Control_Enum.Normal

          Else

            static_wait_count += 1

          End If


        Case Cab_Control_Enum.ExitMode


          If .Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.Cab_Control Then

            'the current operating mode is still being overridden by the cab control,
            'request the operating mode override to go away
            COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Exit_System_Mode)

          End If

          ' The state goes to Overridden, not Normal, so that Normal is reached only after the
          ' valve itself stops reporting the cab control override.
          cab_control_mode = Cab_Control_Enum.Overridden


        Case Cab_Control_Enum.Overridden

          If .Current_Mode.Mode_Override <> Mode_Ovrrd_Stat_e.Cab_Control Then

            cab_control_mode = Cab_Control_Enum.Normal

          Else

            ' While the valve still reports the override, the override controls are redrawn on
            ' every packet. This also puts the radio button back to Override after the undo dialog
            ' is cancelled.
            CabControlCommandMode_CB()

          End If

      End Select

    End With


  End Sub

  Protected Sub CabControlNormal_CB(ByVal allow_mode_overrd As Boolean)

    allow_mode_override(allow_mode_overrd)

    rbCabControlNormal.Checked = True

    With gbMoveToPreset
      .Enabled = False
      .Visible = False
    End With

    pbCabControlImg.Visible = False

  End Sub

  Protected Sub CabControlCommandMode_CB()


    'the cab control is in the overriden state, display to the user the commanded mode

    Select Case Set_Req_System_Mode_Packet.command_mode.mode

      ' Checking a preset button raises rbMoveTo_CheckedChanged. The mode is unchanged, so nothing
      ' is resent, but that handler disables gbMoveToPreset.
      Case System_Status_e.Dead_Standard
        'ensure that the move to standard option is selected
        rbMoveToStandard.Checked = True

      Case System_Status_e.Dead_Raised
        'ensure that the move to raised option is selected
        rbMoveToRaised.Checked = True

      Case System_Status_e.Dead_Lowered
        'ensure that the move to lowered option is selected
        rbMoveToLowered.Checked = True

    End Select


    'verify that the gbMoveToPreset box is visible so that we can change values
    With gbMoveToPreset
      ' This must come after the preset button is checked above, because that check disables the
      ' box again.
      .Enabled = True
      .Visible = True
    End With


    pbCabControlImg.Visible = True

    allow_mode_override(True)

    rbCabControlOverride.Checked = True

  End Sub

  Protected Sub rbMoveTo_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbMoveToLowered.CheckedChanged, rbMoveToStandard.CheckedChanged, rbMoveToRaised.CheckedChanged

    'Called when one of the radio buttons (i.e. rbMoveToStandard, rbMoveToRaised, or rbMoveToLowered) has
    'been manually checked.

    Dim sel_pos As System_Status_e

    If sender Is rbMoveToStandard Then
      sel_pos = System_Status_e.Dead_Standard
    ElseIf sender Is rbMoveToRaised Then
      sel_pos = System_Status_e.Dead_Raised
    ElseIf sender Is rbMoveToLowered Then
      sel_pos = System_Status_e.Dead_Lowered

    End If


    Command_Mode_Override(sel_pos)


  End Sub

#End Region


#End Region

End Class
