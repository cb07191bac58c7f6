' Recalibration dialog of the valve window: the valve finds its lever's centre (MOVE command
' find_center_manual, then find-center data reads until the valve reports the centre found), the
' centre is shown, and Store writes it into the valve's "Angle Center".
Imports SellaLia

Public Class frmAngCenterCal

    ''' <summary>
    ''' Supplied by the caller, and every packet this dialog sends is queued through its
    ''' TX_Scheduler.
    ''' </summary>
    Protected COM_Manager As COM_485_Class
    Protected SI_Continuous As TX_Sched_Item_Send_Continuous_Class
    Protected Angle_Center As UWord_Datum

    Protected Find_Center_Packet As SV_Command_Message
    Protected TXSI_Find_Center As TX_Sched_Item_Send_Once_Class
    Protected Read_Center_Packet As SV_Request_Data_Read_Message
    Protected TXSI_Read_Center As TX_Sched_Item_Send_Once_Class
    Protected TXSI_Angle_Center_Upload As TX_Sched_Item_Upload_Datum_Array_Class

    Protected Finding_Center As Boolean = False
    Protected Found_Center As UInt16

    Public Sub New(ByVal _SI_Continuous As TX_Sched_Item_Send_Continuous_Class, ByVal _Angle_Center As UWord_Datum, ByVal COM As COM_485_Class, ByVal Standard_RH As Single)
        ' This call is required by the designer.
        InitializeComponent()

        ' The continuous status poll belongs to the caller and keeps running after this dialog
        ' closes. Its Rx event drives the lever-angle display and the pacing of the find-center
        ' reads.
        SI_Continuous = _SI_Continuous
        Angle_Center = _Angle_Center
        COM_Manager = COM

        'the status poll is addressed to the valve being recalibrated
        Dim ID As ID_types_e = CType(SI_Continuous, ITX_Scheduler_Item).TX_message.Next_ID

        Find_Center_Packet = New SV_Command_Message(ID, Protocol_Option_Bits_e.Immediate_Response, cmnd_type_e.MOVE)
        Find_Center_Packet.command_move.move_type = Move_Type_Enum.find_center_manual
        TXSI_Find_Center = New TX_Sched_Item_Send_Once_Class(Find_Center_Packet)

        Read_Center_Packet = New SV_Request_Data_Read_Message(ID, Protocol_Option_Bits_e.Immediate_Response)
        Read_Center_Packet.Data_Type = Data_Type_Enum.Special_Locations
        Read_Center_Packet.Spec_Data_ID = Spec_Data_ID_e.Find_Center
        TXSI_Read_Center = New TX_Sched_Item_Send_Once_Class(Read_Center_Packet)

        ' The one-element array wraps the same Angle_Center object the caller passed in, so a
        ' completed upload changes the caller's datum directly.
        TXSI_Angle_Center_Upload = New TX_Sched_Item_Upload_Datum_Array_Class(ID, New Datum_Convert_Interface() {Angle_Center})

        ' The "F1" format rounds to one decimal place, so 12.345 is shown as "12.3".
        lblStandardRH.Text = "Standard ride height: " & Standard_RH.ToString("F1") & " degrees"
        tbxCenter.Text = Angle_Center.ToString
    End Sub

    Private Sub frmAngCenterCal_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        manage_Handlers(True)
    End Sub

    Private Sub frmAngCenterCal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        manage_Handlers(False)
    End Sub

    ''' <summary>
    ''' Every handler is removed before any is added, so repeated calls with True never attach a
    ''' handler twice. A call with False only detaches them.
    ''' </summary>
    Protected Sub manage_Handlers(ByVal add As Boolean)
        ' The status poll outlives this dialog, so its handler is only attached while shown.
        RemoveHandler SI_Continuous.Rx, AddressOf Status_Rx_Invoke
        RemoveHandler TXSI_Read_Center.Rx, AddressOf Center_Rx_Invoke
        RemoveHandler TXSI_Angle_Center_Upload.Finished, AddressOf Upload_Finished_Invoke

        If add Then
            AddHandler SI_Continuous.Rx, AddressOf Status_Rx_Invoke
            AddHandler TXSI_Read_Center.Rx, AddressOf Center_Rx_Invoke
            AddHandler TXSI_Angle_Center_Upload.Finished, AddressOf Upload_Finished_Invoke
        End If
    End Sub

    Protected Sub btnFindCenter_Click(sender As Object, e As EventArgs) Handles btnFindCenter.Click
        ' Both buttons stay disabled until Center_Rx accepts a found centre, so a second search or
        ' a store cannot start while a search is running.
        btnFindCenter.Enabled = False
        btnStore.Enabled = False
        Finding_Center = True
        lblStatus.Text = "Finding center..."
        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Find_Center)
    End Sub

    Public Sub Status_Rx_Invoke(ByVal SI As ISI_Finished, ByVal Message As ISV_Message)
        ' BeginInvoke posts the work to the form's UI thread without blocking the code that raised
        ' Rx. The cast assumes that the poll's replies are process packets.
        BeginInvoke(New Window_Control_Routines.Process_Packet_Monitor_Delegate(AddressOf Status_Rx), CType(Message, SV_Process_Packet_Message))
    End Sub

    Protected Sub Status_Rx(ByVal Next_Message As SV_Process_Packet_Message)
        tbxLeverAngle.Text = Next_Message.Lever_Angle.ToString("F1")

        ' While the valve searches, its find-center state is read once per status packet.
        If Finding_Center AndAlso Not TXSI_Read_Center.Is_Scheduled Then
            COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Read_Center)
        End If
    End Sub

    Public Sub Center_Rx_Invoke(ByVal SI As ISI_Finished, ByVal Message As ISV_Message)
        BeginInvoke(Sub() Center_Rx(CType(Message, SV_DR_Find_Center_Message)))
    End Sub

    Protected Sub Center_Rx(ByVal Center_Message As SV_DR_Find_Center_Message)
        ' A reply with Center_Found False is ignored. Finding_Center stays True, so the next
        ' status packet schedules another read.
        If Finding_Center AndAlso Center_Message.Center_Found Then
            Finding_Center = False
            Found_Center = Center_Message.Angle_Center
            tbxCenter.Text = Found_Center.ToString
            lblStatus.Text = "Center found"
            btnFindCenter.Enabled = True
            btnStore.Enabled = True
        End If
    End Sub

    Protected Sub btnStore_Click(sender As Object, e As EventArgs) Handles btnStore.Click
        btnStore.Enabled = False
        ' The value is only staged in Next_Value here. Upload_Finished either keeps it or calls
        ' Revert, depending on the result.
        Angle_Center.Next_Value = Found_Center
        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_Angle_Center_Upload)
    End Sub

    Protected Sub Upload_Finished_Invoke(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        BeginInvoke(New SI_Finished_Delegate(AddressOf Upload_Finished), item, reason)
    End Sub

    Protected Sub Upload_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        ' Either an extended error or any finish reason other than Completed counts as a failure.
        ' A failure re-enables Store for another try, while a success leaves Store disabled until
        ' the next search.
        If TXSI_Angle_Center_Upload.Extended_Request_Error <> Datumx_Error_Enum.None OrElse reason <> Finished_Reason_Enum.Completed Then
            Angle_Center.Revert()
            lblStatus.Text = "Update failed " & TXSI_Angle_Center_Upload.extended_error_message
            btnStore.Enabled = True
        Else
            lblStatus.Text = "Update completed"
        End If
        ' The box is refreshed in both cases, so it shows the stored value after a success or the
        ' reverted value after a failure.
        tbxCenter.Text = Angle_Center.ToString
    End Sub

End Class
