' Dialog that clears a device's mode override and closes once incoming packets show the override
' is gone. Each showing subscribes to the continuous item's Rx and Finished events and to the
' exit-system-mode item's Finished event. Received packets are marshalled to the UI thread, where
' they update the height text and either close the dialog or schedule or retry the exit item. A
' communication failure swaps in a second panel that explains the reason. COM_485 must be assigned
' before the dialog is shown.
Imports SellaLia

Public Class Undo_Mode_Ovrd_Form

    ''' <summary>
    ''' Shared by every instance, so assigning COM_485 on any instance changes the manager that all
    ''' of them use.
    ''' </summary>
    Protected Shared WithEvents COM_Manager As COM_485_Class = Nothing

    Public Property COM_485 As COM_485_Class
        Get
            Return COM_Manager
        End Get
        Set(ByVal value As COM_485_Class)
            COM_Manager = value
        End Set
    End Property

    Protected WithEvents SI_Continuous As TX_Sched_Item_Send_Continuous_Class
    Protected TXSI_Exit_System_Mode As TX_Sched_Item_Send_Once_Class

    ''' <summary>
    ''' Handlers are not attached here; Shown attaches them each time the dialog opens.
    ''' </summary>
    Public Sub New(ByVal _SI_Continuous As TX_Sched_Item_Send_Continuous_Class, ByVal _TXSI_Exit_System_Mode As TX_Sched_Item_Send_Once_Class)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SI_Continuous = _SI_Continuous
        TXSI_Exit_System_Mode = _TXSI_Exit_System_Mode
    End Sub

    ''' <summary>
    ''' Callers read this after the dialog returns: it is None when the override cleared, and
    ''' Timeout or COM_Disconnect otherwise.
    ''' </summary>
    Protected the_Close_Reason As Close_Reason_Enum = Close_Reason_Enum.None
    Public ReadOnly Property Close_Reason As Close_Reason_Enum
        Get
            Return the_Close_Reason
        End Get
    End Property

    ''' <summary>
    ''' Decides whether Protocol_Finished_Invoke marshals with BeginInvoke or calls directly; once
    ''' set it stays True.
    ''' </summary>
    Protected HasShown As Boolean = False

    Private Sub Undo_Mode_Ovrd_Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        HasShown = True
        ' Mono's ShowDialog keeps the result of the previous showing; the dialog is shown again.
        DialogResult = Windows.Forms.DialogResult.None
        ' The counters and buttons are reset because the same instance can be shown again.
        manage_Handlers(True)
        btnOk.Enabled = True
        btnCancel.Enabled = True
        Exit_System_Mode_Started = False
        Exit_System_Mode_Sent_Count = 0

        If IsNothing(COM_Manager) Then
            Throw New ApplicationException("COM_Manager object is not assigned")
        End If

    End Sub

    ''' <summary>
    ''' Removing first keeps repeated showings from stacking duplicate handlers, because
    ''' RemoveHandler on a delegate that isn't attached does nothing.
    ''' </summary>
    Protected Sub manage_Handlers(ByVal add As Boolean)

        RemoveHandler TXSI_Exit_System_Mode.Finished, AddressOf TXSI_Exit_System_Mode_Finished
        RemoveHandler SI_Continuous.Rx, AddressOf Protocol_Rx_Invoke
        RemoveHandler SI_Continuous.Finished, AddressOf Protocol_Finished_Invoke

        If add Then
            AddHandler TXSI_Exit_System_Mode.Finished, AddressOf TXSI_Exit_System_Mode_Finished
            AddHandler SI_Continuous.Rx, AddressOf Protocol_Rx_Invoke
            AddHandler SI_Continuous.Finished, AddressOf Protocol_Finished_Invoke
        End If

    End Sub

    Protected Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Clear_Mode_Override()
    End Sub

    ''' <summary>
    ''' The flag is set before scheduling so that later packets retry the send rather than trigger
    ''' this auto-clear again. The buttons stay disabled until the exit item's Finished event
    ''' re-enables them.
    ''' </summary>
    Protected Sub Clear_Mode_Override()

        Exit_System_Mode_Started = True
        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Exit_System_Mode)
        btnOk.Enabled = False
        btnCancel.Enabled = False

    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Blocks closing, for example by the title-bar button, until some path has set DialogResult.
    ''' Then it detaches the handlers so the schedule items stop calling into a closed form.
    ''' </summary>
    Private Sub Undo_Mode_Ovrd_Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult = Windows.Forms.DialogResult.None Then
            e.Cancel = True
        Else
            manage_Handlers(False)
        End If
    End Sub

    Protected Sub btnOk2_Click(sender As Object, e As EventArgs) Handles btnOk2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Runs on the scheduler's thread. The Static result drops any packet that arrives while the
    ''' previous BeginInvoke is still pending, so packets are not queued.
    ''' </summary>
    Public Sub Protocol_Rx_Invoke(ByVal SI As SellaLia.ISI_Finished, ByVal Message As ISV_Message)
        Static protocol_rx_result As IAsyncResult = Nothing
        If IsNothing(protocol_rx_result) OrElse protocol_rx_result.IsCompleted Then
            If DialogResult = Windows.Forms.DialogResult.None Then
                Static protocol_rx_del As New Window_Control_Routines.Process_Packet_Monitor_Delegate(AddressOf Protocol_Rx)
                protocol_rx_result = BeginInvoke(protocol_rx_del, CType(Message, SV_Process_Packet_Message))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Protocol_Rx_Invoke.
    ''' </summary>
    Public Sub Protocol_Rx(ByVal Next_Message As SV_Process_Packet_Message)

        tbxHeight.Text = Datatypes.Height_Preset_ToString(Next_Message.Next_Height)

        ' Any status other than Mode_Override_Active counts as cleared.
        If Not Next_Message.Current_Mode.Mode_Override = Mode_Ovrrd_Stat_e.Mode_Override_Active Then

            the_Close_Reason = Close_Reason_Enum.None

            ' Removes any pending exit send so it isn't transmitted after the dialog closes.
            If TXSI_Exit_System_Mode.Is_Scheduled Then
                TXSI_Exit_System_Mode.Remove = True
            End If

            DialogResult = Windows.Forms.DialogResult.OK

        Else
            If Exit_System_Mode_Started Then

                ' The count grows once per finished exit send. With the maximum of 3, the dialog
                ' closes with Timeout on the first packet that still shows the override after the
                ' fourth send has finished.
                If Exit_System_Mode_Sent_Count > Exit_System_Mode_MAX_TRIES Then
                    ' we failed to get a response
                    the_Close_Reason = Close_Reason_Enum.Timeout
                    DialogResult = Windows.Forms.DialogResult.Cancel
                Else
                    ' Reschedules only when the item isn't already queued, so the scheduler holds
                    ' at most one copy.
                    If Not TXSI_Exit_System_Mode.Is_Scheduled Then
                        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Exit_System_Mode)
                    End If
                End If

            Else
                ' see if state specified that we want is same as what we are going into
                If Next_Message.Current_Mode.Status = Datatypes.toSystem_Status(Next_Message.Next_Height) Then
                    ' If the device's status already matches the preset's status, the override is
                    ' cleared without the user pressing Ok.
                    Clear_Mode_Override()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Before the first Shown the call is made directly on the calling thread. After that, a Static
    ''' result drops a call that overlaps one still pending.
    ''' </summary>
    Protected Sub Protocol_Finished_Invoke(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)

        If HasShown Then

            Static protocol_finished_result As IAsyncResult = Nothing
            If IsNothing(protocol_finished_result) OrElse protocol_finished_result.IsCompleted Then
                Static protocol_finished_del As New SI_Finished_Delegate(AddressOf Protocol_Finished)
                protocol_finished_result = BeginInvoke(protocol_finished_del, item, reason)
            End If

        Else

            Protocol_Finished(item, reason)

        End If

    End Sub

    Protected Sub Protocol_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)

        ' Any other reason leaves Close_Reason and the label unchanged, but the panels are still
        ' swapped.
        Select Case reason
            Case Finished_Reason_Enum.Timeout, Finished_Reason_Enum.Retries_Exceeded
                the_Close_Reason = Close_Reason_Enum.Timeout
                lblCOM_reason.Text = "Communication timeout."
            Case Finished_Reason_Enum.Disconnected, Finished_Reason_Enum.Port_Closed
                the_Close_Reason = Close_Reason_Enum.COM_Disconnect
                lblCOM_reason.Text = "COM port disconnected."
        End Select

        ' The reason stays on screen; its Ok button (btnOk2) closes the dialog with Cancel.
        Panel1.Visible = False
        Panel2.Visible = True

    End Sub

    Protected Exit_System_Mode_Started As Boolean
    Protected Exit_System_Mode_Sent_Count As Integer
    Protected Const Exit_System_Mode_MAX_TRIES As Integer = 3
    ''' <summary>
    ''' Called from the scheduler's side, so the counter is updated there and only the button
    ''' changes are marshalled to the UI thread.
    ''' </summary>
    Protected Sub TXSI_Exit_System_Mode_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        Exit_System_Mode_Sent_Count += 1
        BeginInvoke(Sub()
                        btnOk.Enabled = True
                        btnCancel.Enabled = True
                    End Sub)
    End Sub

End Class
