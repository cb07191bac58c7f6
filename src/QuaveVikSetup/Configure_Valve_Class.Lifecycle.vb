' Runs the lifecycle of a form that configures one valve device. The constructor builds a
' continuous poll item and loads NVM settings, and Finish_Init then creates the upload items, sets
' height limits from the standard ride height, schedules the poll and marks the form complete.
' Every close goes through Close_Flags.Reason. While an RS485 mode override is active, the close
' is cancelled and the override is cleared first. Otherwise the poll item is removed, and its
' Finished handler closes the form through Close_del. Plain user closes only hide the form so it
' can be reused.
Imports System.Threading
Imports SellaLia

Partial Public Class Configure_Valve_Class
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Poll item whose Rx events refresh the display and whose Finished event drives the form
    ''' closing; it is built in the constructor but scheduled only in Finish_Init.
    ''' </summary>
    Protected WithEvents SI_Continuous As TX_Sched_Item_Send_Continuous_Class

    'Track last mode received in Process_Packet messages.
    Protected previous_mode As System_Status_e = System_Status_e.StartUp

#Region "Valve Status Control"
    ''' <summary>
    ''' Kept as an Integer and cast through Status; it starts as New and becomes Complete only at
    ''' the end of Finish_Init.
    ''' </summary>
    Protected Configure_Status As Integer = Configure_Valve_Enum.Configure_Valve_New

    Public Property Status As Configure_Valve_Enum
        Get
            Return CType(Configure_Status, Configure_Valve_Enum)
        End Get
        Set(ByVal value As Configure_Valve_Enum)
            Configure_Status = CInt(value)
        End Set
    End Property

#End Region

    Public Sub New(ByVal Device_ID2 As ID_types_e)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Device_ID = Device_ID2

        ' The item wraps an empty protocol message with the Send_All_Ready option and is not
        ' scheduled until Finish_Init runs.
        SI_Continuous = New TX_Sched_Item_Send_Continuous_Class(New SV_Empty_Protocol_Message(Device_ID, Protocol_Option_Bits_e.Send_All_Ready))
        SI_Continuous.Ignore = True

        ' Finish_Init reads NVM.SupportedFormat, so NVM must be initialised here before
        ' Finish_Init is called.
        NVM_Init()
    End Sub

    Protected Sub Finish_Init()
        ' The return-to-ride-height feature needs NVM format 2 or higher; its upload item and the
        ' mode override are set up only in this branch, and older formats get disabled, greyed
        ' controls with an explanatory tooltip instead.
        If NVM.SupportedFormat >= 2 Then
            TXSI_EnableRet2RH_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(Device_ID, New Datum_Convert_Interface() {EnableRet2RH})


            AddHandler TXSI_EnableRet2RH_Upload.Finished, AddressOf Upload_Finished_Invoke

            Mode_Override_Init(Device_ID)
        Else
            tbxEnableRet2RH_Display.Enabled = False
            lblEnableRet2RH_Display.ForeColor = Color.Gray
            cbEnableRet2RH.Enabled = False
            allow_mode_override(False)
            ' ShowAlways lets the tooltip appear even though the controls it explains are
            ' disabled.
            ttConfigure_Valve.ShowAlways = True

            Dim Main_TXT As String = "This feature is only compatible with firmware H16060 rev. -01E or newer"
            Dim In_Section_TXT As String = Main_TXT & "." & vbCrLf & "Refer to manual for upgrade instructions"
            ttConfigure_Valve.SetToolTip(lblEnableRet2RH_Display, Main_TXT)

            lblEnableRet2RH_Details.Text = In_Section_TXT
            ttConfigure_Valve.SetToolTip(gbCabControl, Main_TXT)

            lblEnableRet2RH_Details.ForeColor = Color.LightGray

        End If
        TXSI_Angle_Direction_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(Device_ID, New Datum_Convert_Interface() {Angle_Direction})
        TXSI_LoweredHeight_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(Device_ID, New Datum_Convert_Interface() {Lowered_Height_Rel})
        TXSI_RaisedHeight_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(Device_ID, New Datum_Convert_Interface() {Raised_Height_Rel})
        ' Unlike the other items, the standard ride height upload sends the whole
        ' All_Ride_Heights_Rel array in one item.
        TXSI_StandardRideHeight_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(Device_ID, All_Ride_Heights_Rel)

        AddHandler TXSI_Angle_Direction_Upload.Finished, AddressOf Upload_Finished_Invoke
        AddHandler TXSI_LoweredHeight_Upload.Finished, AddressOf Upload_Finished_Invoke
        AddHandler TXSI_RaisedHeight_Upload.Finished, AddressOf Upload_Finished_Invoke
        AddHandler TXSI_StandardRideHeight_Upload.Finished, AddressOf Upload_Finished_Invoke

        ' The limits are passed as functions, so they read Standard_RH when called and use the
        ' pending Next_Value if valid, else Last_Value; with a standard height of 20, the raised
        ' minimum is 25 and the maximum is 20 + Standard_RH.Default_Maximum.
        Raised_Height_Abs.Set_Min_Max(
            Function()
                If Standard_RH.IsNextValid Then
                    Return Standard_RH.Next_Value + 5.0R
                Else
                    Return Standard_RH.Last_Value + 5.0R
                End If
            End Function,
            Function()
                If Standard_RH.IsNextValid Then
                    Return Standard_RH.Next_Value + Standard_RH.Default_Maximum
                Else
                    Return Standard_RH.Last_Value + Standard_RH.Default_Maximum
                End If
            End Function)

        ' The lowered height mirrors the raised limits: with a standard height of 20, the maximum
        ' is 15 and the minimum is 20 + Lowered_Height_Abs.Default_Minimum, so lowered stays at
        ' least 5 below standard and raised at least 5 above.
        Lowered_Height_Abs.Set_Min_Max(
            Function()
                If Standard_RH.IsNextValid Then
                    Return Standard_RH.Next_Value + Lowered_Height_Abs.Default_Minimum
                Else
                    Return Standard_RH.Last_Value + Lowered_Height_Abs.Default_Minimum
                End If
            End Function,
            Function()
                If Standard_RH.IsNextValid Then
                    Return Standard_RH.Next_Value - 5.0R
                Else
                    Return Standard_RH.Last_Value - 5.0R
                End If
            End Function)

        ' The poll is scheduled only after the upload items and limits exist, since its Rx handler
        ' updates the display from them.
        COM_Manager.TX_Scheduler.Schedule_Item(SI_Continuous)

        AddHandler SI_Continuous.Rx, AddressOf Update_Display_Invoke
        AddHandler SI_Continuous.Finished, AddressOf SI_Continuous_Finished

        ' The move-to-monitor handler is attached only when a system mode request item exists.
        If Not IsNothing(TXSI_Set_Req_System_Mode) Then
            AddHandler SI_Continuous.Rx, AddressOf MoveTo_Monitor_Invoke
        End If

        Display_Settings()

        Configure_Status = Configure_Valve_Enum.Configure_Valve_Complete

        ' Marking the device found is the last step, after the form is fully wired.
        COM_Manager.COM.Device_Found(Device_ID) = True
    End Sub

    ''' <summary>
    ''' Both the relative and absolute heights are reverted, so the two views of each height stay
    ''' consistent.
    ''' </summary>
    Protected Sub Discard_Changes()
        Standard_RH.Revert()
        Lowered_Height_Rel.Revert()
        Raised_Height_Rel.Revert()
        Lowered_Height_Abs.Revert()
        Raised_Height_Abs.Revert()
    End Sub

    Protected Sub Display_Settings()
        Update_Title()
        tbxStandardRideHeight.Text = Standard_RH.ToString
        tbxLoweredHeight.Text = Lowered_Height_Abs.ToString
        tbxRaisedHeight.Text = Raised_Height_Abs.ToString

        ' EnableRet2RH may be Nothing, so the checkbox and its text are refreshed only when it
        ' exists.
        If Not IsNothing(EnableRet2RH) Then
            cbEnableRet2RH.Checked = EnableRet2RH.Last_Value
            lblEnableRet2RH_Details.Text = "This feature is active when vehicle is left in dump mode and vehicular speed exceeds " & Dump_Spd_Limit.ToString & " MPH"
        End If
        ' Last_PP_Message is Nothing before the first packet and after the poll finishes, so the
        ' mode box then keeps its old text.
        If Not IsNothing(Last_PP_Message) Then
            tbxCurrentMode.Text = Last_PP_Message.Current_Mode.ToString
        End If

    End Sub

    Protected Sub Configure_Valve_Class_Loaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Save tpcMain original size
        tpcMain_Minimum_Size = tpcMain.ClientSize

        ' The point is centred horizontally on lblMode and sits 1.5 label heights below its top; a
        ' label at (100,40) sized 60x20 gives (130,70).
        Center_Top = New PointF(lblMode.Location.X + lblMode.Size.Width \ 2, lblMode.Location.Y + CSng(lblMode.Size.Height * 1.5))

        Calculate_Points(Center_Top, 1, up_arrow_points, middle_points, down_arrow_points)
    End Sub

    ''' <summary>
    ''' BeginInvoke needs a window handle, so the close paths use this flag to choose between
    ''' invoking and acting directly.
    ''' </summary>
    Public Has_Shown As Boolean = False

    Protected Sub Configure_Valve_Class_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Has_Shown = True

    End Sub

    ''' <summary>
    ''' Acts only when no close is already in progress, so repeated requests from the main form are
    ''' ignored.
    ''' </summary>
    Public Sub Setup_App_Close()
        If Close_Flags.Reason = Close_Reason_Enum.None Then
            Close_Flags.Reason = Close_Reason_Enum.MainForm_Request

            If Is_RS485_Mode_Ovrd_Set() Then
                Close_during_ModeOverride_invoke()
            ElseIf SI_Continuous.Is_Scheduled Then
                ' Removing the poll item raises its Finished event, and SI_Continuous_Finished
                ' then closes the form.
                SI_Continuous.Remove = True
            Else
                ' No poll is pending, so the form is closed directly.
                COM_Manager.COM.Device_Found(Device_ID) = False

                BeginInvoke(Close_del)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A reason already set, for example MainForm_Request before a removal, is kept; only Timeout,
    ''' Cancelled and Rejected set a new one, and other finish reasons leave it as it was.
    ''' </summary>
    Protected Sub SI_Continuous_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        If Close_Flags.Reason = Close_Reason_Enum.None Then
            Select Case reason
                Case Finished_Reason_Enum.Timeout
                    Close_Flags.Reason = Close_Reason_Enum.Timeout
                Case Finished_Reason_Enum.Cancelled, Finished_Reason_Enum.Rejected
                    Close_Flags.Reason = Close_Reason_Enum.COM_Disconnect
            End Select
        End If

        If Is_RS485_Mode_Ovrd_Set() Then
            Close_during_ModeOverride_invoke()
        Else
            If Not IsNothing(Last_PP_Message) Then
                Last_PP_Message = Nothing
            End If

            ' Before the form is shown there is no handle to invoke on, so the device is only
            ' marked as not found.
            If Has_Shown Then
                BeginInvoke(Close_del)
            Else
                COM_Manager.COM.Device_Found(Device_ID) = False
            End If
        End If
    End Sub

    Protected Sub Close_during_ModeOverride_invoke()
        If Has_Shown Then
            ' The static handle keeps at most one queued call; further requests made while one is
            ' pending are dropped.
            Static handle As IAsyncResult = Nothing
            Static invoke_del As MethodInvoker = New MethodInvoker(AddressOf Close_during_ModeOverride)

            If IsNothing(handle) OrElse handle.IsCompleted Then
                handle = BeginInvoke(invoke_del)
            End If
        Else
            Close_during_ModeOverride()
        End If
    End Sub

    ' Mono drops a close on a form that a modal dialog, such as the firmware loader, has disabled,
    ' so the form is enabled first.
    Protected Close_del As MethodInvoker = Sub()
                                               Enabled = True
                                               Close()
                                           End Sub

    ''' <summary>
    ''' Returns False until a status packet has arrived, so closes before that skip the override
    ''' path.
    ''' </summary>
    Public Function Is_RS485_Mode_Ovrd_Set() As Boolean
        If IsNothing(Last_PP_Message) Then
            Return False
        Else
            Return Last_PP_Message.Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.RS485
        End If
    End Function

    Protected Sub Close_during_ModeOverride()
        ' FormClosing sets Processed_Mode_Override once the poll is being removed, so the override
        ' is not handled twice during that close.
        If Not Close_Flags.Processed_Mode_Override Then
            Select Case Close_Flags.Reason
                Case Close_Reason_Enum.User_Request, Close_Reason_Enum.MainForm_Request
                    ' Only Ok and Cancelled results are acted on; any other result leaves the
                    ' close request pending.
                    Select Case Clear_Mode_Override()
                        Case Progress_Enum.Ok
                            If Close_Flags.Reason = Close_Reason_Enum.MainForm_Request Then
                                If SI_Continuous.Is_Scheduled Then
                                    SI_Continuous.Remove = True
                                Else
                                    BeginInvoke(Close_del)
                                End If
                            Else
                                ' A user close ends with the form hidden, not disposed, just as in
                                ' FormClosing.
                                Me.Hide()
                                ' Done with this close, so a later one (the app's exit) acts again.
                                Close_Flags.Reason = Close_Reason_Enum.None
                            End If
                        Case Progress_Enum.Cancelled
                            ' Resetting the reason lets a later close start again, and the event
                            ' tells listeners that this close did not happen.
                            Close_Flags.Reason = Close_Reason_Enum.None

                            RaiseEvent FormNotClosing(Me)
                    End Select
            End Select
        End If
    End Sub

    Protected Sub Configure_Valve_Class_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' An active override cancels this close and reroutes it; a user or unknown close becomes
        ' User_Request, and any other close reason becomes MainForm_Request.
        If Is_RS485_Mode_Ovrd_Set() AndAlso Not Close_Flags.Processed_Mode_Override Then
            If Close_Flags.Reason = Close_Reason_Enum.None Then
                If e.CloseReason = CloseReason.UserClosing OrElse e.CloseReason = CloseReason.None Then
                    Close_Flags.Reason = Close_Reason_Enum.User_Request
                Else
                    Close_Flags.Reason = Close_Reason_Enum.MainForm_Request
                End If
            End If

            e.Cancel = True

            Close_during_ModeOverride_invoke()
            Exit Sub
        Else
            Select Case Close_Flags.Reason
                ' While the poll is still scheduled, removing it and setting
                ' Processed_Mode_Override lets this close continue; the timeout message appears
                ' only after the poll has already gone.
                Case Close_Reason_Enum.Timeout, Close_Reason_Enum.MainForm_Request
                    If SI_Continuous.Is_Scheduled Then
                        SI_Continuous.Remove = True
                        Close_Flags.Processed_Mode_Override = True
                    Else
                        If Close_Flags.Reason = Close_Reason_Enum.Timeout Then
                            MessageBox.Show("The QuaveVik " & Chr(34) & Datatypes.ID_Name_Text(Device_ID) & Chr(34) & " disconnected from the 485 network", "Valve Disconnected", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If

                    COM_Manager.COM.Device_Found(Device_ID) = False
                Case Close_Reason_Enum.COM_Disconnect
                    If SI_Continuous.Is_Scheduled Then
                        SI_Continuous.Remove = True
                    End If

                    COM_Manager.COM.Device_Found(Device_ID) = False
                Case Close_Reason_Enum.None, Close_Reason_Enum.User_Request
                    ' Invalid values are treated like unsaved edits, so the user is asked before
                    ' they are reverted.
                    If (Not Values_valid()) OrElse Any_field_Changed() Then
                        If MessageBox.Show("Do you want to discard the changes?", "Discarding Changes",
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            Discard_Changes()
                            Display_Settings()
                        End If
                    End If
                    'Cannot Have focus shift upon closing.Causes Device_Enabler_sub textbox validation exception.
                    Me.Hide()
                    ' Cancelling after hiding keeps the form alive for the next time it is opened.
                    e.Cancel = True
            End Select

        End If

        ' Every path except the rerouted override close clears the reason, so the next close
        ' starts fresh.
        Close_Flags.Reason = Close_Reason_Enum.None
    End Sub


    Protected Sub rbAngle_Direction_C_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAngle_Direction_C.CheckedChanged
        ' The choice is only staged as Next_Value; it reaches the device only through
        ' btnStoreDirection.
        If rbAngle_Direction_C.Checked Then
            ' rbAngle_Direction_C checked maps to Clockwise; any other state maps to Counter_Clockwise.
            Angle_Direction.Next_Value = Raise_Direction_Enum.Clockwise
        Else
            Angle_Direction.Next_Value = Raise_Direction_Enum.Counter_Clockwise
        End If
    End Sub


    Protected Sub btnStoreDirection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStoreDirection.Click
        ' Disabling the button blocks a second scheduling of the same upload, and the Enter key
        ' handler checks this state as well.
        btnStoreDirection.Enabled = False

        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Angle_Direction_Upload)
    End Sub

    Protected Sub rbAngle_Direction_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbAngle_Direction_CC.KeyUp, rbAngle_Direction_C.KeyUp
        If e.KeyCode = Keys.Enter AndAlso Angle_Direction.IsNextValid AndAlso btnStoreDirection.Enabled Then
            btnStoreDirection_Click(sender, Nothing)
        End If
    End Sub

    Protected Sub cbEnableRet2RH_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEnableRet2RH.CheckStateChanged
        ' This only stages the value; Display_Settings shows Last_Value, the stored value, not
        ' this one.
        EnableRet2RH.Next_Value = cbEnableRet2RH.Checked
    End Sub

#Region "Screen Resize"
    ''' <summary>
    ''' Set from tpcMain.ClientSize in the Load handler, before any resize happens.
    ''' </summary>
    Protected tpcMain_Minimum_Size As New System.Drawing.Size
  
#End Region

End Class
