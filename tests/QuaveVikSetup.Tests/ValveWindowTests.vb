' Tests of the valve window's jobs (Configure_Valve_Class, its undo dialog and the recalibration
' dialog), run through their own handlers against a valve stand-in started afresh for each test.
Imports System.Reflection

<Collection("Valve network")>
Public Class ValveWindowTests
    Implements IDisposable

    ' One stand-in valve (ID 10) reporting fault codes 0 and 2.
    Private ReadOnly Stand_In As New Valve_Stand_In("10 -fault 10:0x0005")
    Private ReadOnly Main As frmQuaveVikSetupMain
    Private ReadOnly Valve As Configure_Valve_Class

    ''' <summary>
    ''' Opens the main window on the stand-in and the valve window through Configure SmartValve, and
    ''' waits for the first status packet.
    ''' </summary>
    Public Sub New()
        Main = Start_Main(Stand_In.Port)
        ' Configure is expected to open exactly one valve window; Single throws otherwise.
        Find(Of Button)(Main, "btnConfigure").PerformClick()
        Valve = Application.OpenForms.OfType(Of Configure_Valve_Class)().Single()
        ' The current mode is filled only once a status packet has been shown, so tests start with
        ' the window's values in place.
        Pump_Until(Function() Text_Of("tbxCurrentMode") <> "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Exit_Main(Main)
        Finally
            Stand_In.Dispose()
        End Try
    End Sub

    Private Function Text_Of(ByVal name As String) As String
        ' Find(Of Control) serves text boxes and labels alike, since only Text is read.
        Return Find(Of Control)(Valve, name).Text
    End Function

    ''' <summary>
    ''' Types text into a box as the user does: the text, then a key coming up.
    ''' </summary>
    Private Sub Type_Into(ByVal name As String, ByVal text As String)
        Dim tbx As TextBox = Find(Of TextBox)(Valve, name)
        tbx.Text = text
        ' Marked as modified, as typing would leave it, because Text was set in code.
        tbx.Modified = True
        ' OnKeyUp is protected, so it is called by reflection. This raises KeyUp with the Back key
        ' as a user's keystroke would.
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tbx, {New KeyEventArgs(Keys.Back)})
        ' Lets anything the key-up handlers posted run before the caller checks the result.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks a Store button and waits for the upload's result in the status bar.
    ''' </summary>
    Private Sub Store_And_Wait(ByVal button_name As String)
        ' Cleared so the wait below can see only this upload's result.
        Find(Of StatusStrip)(Valve, "StatusStrip1").Items("lblStatus_Warning").Text = ""
        Find(Of Button)(Valve, button_name).PerformClick()
        Pump_Until(Function() Status_Warning() <> "")
    End Sub

    Private Function Status_Warning() As String
        Return Find(Of StatusStrip)(Valve, "StatusStrip1").Items("lblStatus_Warning").Text
    End Function

    ''' <summary>
    ''' Reads one NVM value back from the stand-in valve.
    ''' </summary>
    Private Function Stored(ByVal name As String) As String
        ' The window's COM_Manager is a non-public shared property, so it is read by reflection.
        ' The read goes out over the same port and scheduler the window uses.
        Dim COM As COM_485_Class = GetType(Configure_Valve_Class).GetProperty("COM_Manager", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim NVM As NVM_List = NVM_List.Allocate(2)
        Dim index As UInt16
        ' Looks up the datum's index by name; the index is used both for the request and for
        ' reading the result.
        NVM.Find(name, index)
        Dim item As New TX_Sched_Item_Download_to_Datum_Array_Class(CType(10, ID_types_e), {NVM.NVM_Datum_Array(index)})
        Dim finished As Boolean = False
        ' Attached before scheduling, so a quick finish is not missed.
        AddHandler item.Finished, Sub() finished = True
        COM.TX_Scheduler.Schedule_Item(item)
        ' Waits up to the default 20 s for the valve's reply.
        Pump_Until(Function() finished)
        Return NVM.NVM_Datum_Array(index).ToString
    End Function

    <Fact>
    Public Sub Opens_from_the_main_window_with_the_valves_values()
        Assert.True(Valve.Visible)
        Assert.Equal("2.0", Text_Of("tbxStandardRideHeight"))
        Assert.Equal("10.0", Text_Of("tbxRaisedHeight"))
        Assert.Equal("-3.0", Text_Of("tbxLoweredHeight"))
        Assert.True(Find(Of RadioButton)(Valve, "rbAngle_Direction_CC").Checked)
        Assert.True(Find(Of CheckBox)(Valve, "cbEnableRet2RH").Checked)
    End Sub

    <Fact>
    Public Sub Monitor_shows_the_valves_status()
        Assert.Equal(Color.Green, Find(Of TextBox)(Valve, "tindEngineRunning").BackColor)
        Assert.Equal(Color.Green, Find(Of TextBox)(Valve, "tindFault").BackColor)
        Assert.NotEqual(Color.Green, Find(Of TextBox)(Valve, "tindDumpSwitch").BackColor)
        Assert.Equal("stopped", Text_Of("tbxSpeed_State"))
        Assert.Equal("12.6", Text_Of("tbxVpow"))
        Assert.Equal("2.0", Text_Of("tbxLeverAngle"))
    End Sub

    <Fact>
    Public Sub Lever_direction_is_stored()
        Find(Of RadioButton)(Valve, "rbAngle_Direction_C").Checked = True
        Pump_Until(Function() Find(Of Button)(Valve, "btnStoreDirection").Enabled)
        Store_And_Wait("btnStoreDirection")
        Assert.Equal("Update completed", Status_Warning())
        ' After choosing rbAngle_Direction_C, the valve holds 0.
        Assert.Equal("0", Stored("Angle Direction"))
    End Sub

    <Fact>
    Public Sub Heights_are_stored_relative_to_the_standard_height()
        Type_Into("tbxStandardRideHeight", "3.0")
        Pump_Until(Function() Find(Of Button)(Valve, "btnStoreStandardRideHeight").Enabled)
        Store_And_Wait("btnStoreStandardRideHeight")
        Assert.Equal("Update completed", Status_Warning())
        ' Raised and lowered are stored as offsets from the standard height. The boxes keep 10.0
        ' and -3.0, so with a standard of 3.0 the valve holds 10.0 − 3.0 = 7.0 and −3.0 − 3.0 =
        ' −6.0.
        Assert.Equal({"3.0", "7.0", "-6.0"}, {Stored("Ride Height"), Stored("Raise Height"), Stored("Low Height Limit")})

        ' Each entry gives the box, the typed value, the NVM name and the stored offset: 11.0 −
        ' 3.0 = 8.0 and −4.0 − 3.0 = −7.0.
        For Each height As String() In {({"Raised", "11.0", "Raise Height", "8.0"}), ({"Lowered", "-4.0", "Low Height Limit", "-7.0"})}
            Type_Into("tbx" & height(0) & "Height", height(1))
            Pump_Until(Function() Find(Of Button)(Valve, "btnStore" & height(0) & "Height").Enabled)
            Store_And_Wait("btnStore" & height(0) & "Height")
            Assert.Equal(height(3), Stored(height(2)))
        Next
    End Sub

    <Fact>
    Public Sub Out_of_range_height_shows_its_error_and_cannot_be_stored()
        Type_Into("tbxRaisedHeight", "2.5")
        ' 2.5 is refused: the box turns orange and Store stays disabled, and 11.0 then enables it.
        Pump_Until(Function() Find(Of TextBox)(Valve, "tbxRaisedHeight").BackColor = Color.Orange)
        Assert.False(Find(Of Button)(Valve, "btnStoreRaisedHeight").Enabled)
        Type_Into("tbxRaisedHeight", "11.0")
        Pump_Until(Function() Find(Of Button)(Valve, "btnStoreRaisedHeight").Enabled)
    End Sub

    <Fact>
    Public Sub Change_of_more_than_2_degrees_asks_first()
        ' Going from −3.0 to −6.0 is a change of 3, more than 2, so storing asks first.
        Type_Into("tbxLoweredHeight", "-6.0")
        Pump_Until(Function() Find(Of Button)(Valve, "btnStoreLoweredHeight").Enabled)
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "No"))
            Find(Of Button)(Valve, "btnStoreLoweredHeight").PerformClick()
            ' No wait is needed: the question is modal, so PerformClick returns only after the
            ' answerer has clicked No.
            Assert.Equal({"Large change in Height Settings"}, answerer.Captions)
        End Using
        Assert.Equal("-3.0", Text_Of("tbxLoweredHeight"))
        ' Still the start value, −3.0 − 2.0 = −5.0.
        Assert.Equal("-5.0", Stored("Low Height Limit"))

        Type_Into("tbxLoweredHeight", "-6.0")
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "Yes"))
            Store_And_Wait("btnStoreLoweredHeight")
        End Using
        ' After Yes, −6.0 − 2.0 = −8.0 is stored.
        Assert.Equal("-8.0", Stored("Low Height Limit"))
    End Sub

    <Fact>
    Public Sub Auto_return_to_ride_height_is_stored_at_once()
        ' (Mono raises CheckStateChanged for a change of CheckState, as a click makes, not of Checked)
        Find(Of CheckBox)(Valve, "cbEnableRet2RH").CheckState = CheckState.Unchecked
        ' No Store button is pressed: the change itself starts the upload.
        Pump_Until(Function() Status_Warning() <> "")
        Assert.Equal("Update completed", Status_Warning())
        Assert.Equal("False", Stored("Enable Ride Height when moving"))
        Assert.Contains("15 MPH", Text_Of("lblEnableRet2RH_Details"))
    End Sub

    <Fact>
    Public Sub Active_fault_codes_are_listed_with_their_descriptions()
        Dim tabs As TabControl = Find(Of TabControl)(Valve, "tpcMain")
        tabs.SelectedTab = tabs.TabPages("tpFaultCodes")
        Dim codes As ListBox = Find(Of ListBox)(Valve, "lbActive_Fault_Codes")
        Pump_Until(Function() codes.Items.Count = 2)
        ' The enum names of codes 0 and 2, in that order.
        Assert.Equal({[Enum].GetName(GetType(Faultcodes_Enum), 0), [Enum].GetName(GetType(Faultcodes_Enum), 2)}, codes.Items.Cast(Of String)())
        codes.SelectedIndex = 1
        ' Row 1 is code 2, and its description fills the box.
        Assert.Contains(Fault_Codes_Class.FaultCodeDescriptions(2).Description, Text_Of("tbxFC_Description"))
    End Sub

    <Fact>
    Public Sub Cab_control_override_moves_to_a_preset_and_the_undo_dialog_returns_to_normal()
        ' twice: the window shows its undo dialog again the second time, there on closing
        For Each preset As Tuple(Of String, String) In {Tuple.Create("rbMoveToRaised", "10.0"), Tuple.Create("rbMoveToLowered", "-3.0")}
            Find(Of RadioButton)(Valve, "rbCabControlOverride").Checked = True
            Pump_Until(Function() Valve.Is_RS485_Mode_Ovrd_Set() AndAlso Find(Of GroupBox)(Valve, "gbMoveToPreset").Enabled)
            Find(Of RadioButton)(Valve, preset.Item1).Checked = True
            ' The lever reaches the chosen preset: 10.0 for raised, −3.0 for lowered, the window's
            ' heights.
            Pump_Until(Function() Text_Of("tbxLeverAngle") = preset.Item2)
            Assert.Equal(Color.Green, Find(Of TextBox)(Valve, "tbxModeOvrdDatalink").BackColor)

            Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "Ok"))
                ' The first pass leaves override by choosing Normal, the second by closing the
                ' window. Each path shows the undo dialog.
                If preset.Item1 = "rbMoveToRaised" Then Find(Of RadioButton)(Valve, "rbCabControlNormal").Checked = True Else Valve.Close()
                Pump_Until(Function() answerer.Captions.Count > 0)
                Assert.Equal({"Warning: Releasing mode override"}, answerer.Captions)
            End Using
            Assert.False(Valve.Is_RS485_Mode_Ovrd_Set())
            ' Back at the standard ride height of 2.0, with the preset group hidden.
            Pump_Until(Function() Text_Of("tbxLeverAngle") = "2.0" AndAlso Find(Of GroupBox)(Valve, "gbMoveToPreset").Visible = False)
        Next

        ' the valve falls silent (rebooting) while the undo dialog is open: the dialog shows why until its Ok is clicked
        ' polling stops while the window is hidden: only once it is shown again do the state and its radio button return to Normal
        Valve.Show()
        Pump_Until(Function() Not Valve.Is_Mode_Override_Set() AndAlso Find(Of RadioButton)(Valve, "rbCabControlNormal").Checked)
        Find(Of RadioButton)(Valve, "rbCabControlOverride").Checked = True
        Pump_Until(Function() Valve.Is_RS485_Mode_Ovrd_Set() AndAlso Find(Of GroupBox)(Valve, "gbMoveToPreset").Enabled)
        Find(Of RadioButton)(Valve, "rbMoveToRaised").Checked = True
        Pump_Until(Function() Text_Of("tbxLeverAngle") = "10.0")
        Dim COM As COM_485_Class = GetType(Configure_Valve_Class).GetProperty("COM_Manager", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim rebooted As Boolean = False, reason As String = Nothing
        ' The dialog stays open while it is answered each tick. The first answer schedules one
        ' reboot, and rebooted keeps it from repeating. Once Panel2 shows, the reason is read and
        ' Ok2 is clicked.
        Using answerer As New Dialog_Answerer(Sub(dlg)
                                                  If dlg.Text <> "Warning: Releasing mode override" Then
                                                      Click(dlg, "OK")
                                                  ElseIf Find(Of Panel)(dlg, "Panel2").Visible Then
                                                      reason = Find(Of Label)(dlg, "lblCOM_reason").Text
                                                      Find(Of Button)(dlg, "btnOk2").PerformClick()
                                                  ElseIf Not rebooted Then
                                                      rebooted = True
                                                      ' A single REBOOT command to valve 10 makes it fall
                                                      ' silent.
                                                      COM.TX_Scheduler.Schedule_Item(New TX_Sched_Item_Send_Once_Class(New SV_Command_Message(CType(10, ID_types_e), Protocol_Option_Bits_e.None, cmnd_type_e.REBOOT)))
                                                  End If
                                              End Sub)
            Valve.Close()
            ' This time closing ends in disposal, not hiding.
            Pump_Until(Function() Valve.IsDisposed)
        End Using
        Assert.Equal("Communication timeout.", reason)
    End Sub

    <Fact>
    Public Sub Recalibration_finds_the_center_and_stores_it()
        Using answerer As New Dialog_Answerer(Sub(dlg)
                                                  ' Called on each tick while the dialog is open. It
                                                  ' acts by the dialog's state, Find Center, then
                                                  ' Store, then Close, and does nothing while the
                                                  ' dialog is busy.
                                                  If Find(Of Label)(dlg, "lblStatus").Text = "" Then
                                                      Click(dlg, "Find Center")
                                                  ElseIf Find(Of Button)(dlg, "btnStore").Enabled Then
                                                      Click(dlg, "Store")
                                                  ElseIf Find(Of Label)(dlg, "lblStatus").Text = "Update completed" Then
                                                      Click(dlg, "Close")
                                                  End If
                                              End Sub)
            Valve.Recalibrate_Valve()
            ' Distinct because the same dialog is answered many times.
            Assert.Equal({"Recalibrate Valve"}, answerer.Captions.Distinct())
        End Using
        Assert.Equal("532", Stored("Angle Center"))
    End Sub

    <Fact>
    Public Sub Load_Firmware_closes_the_window_and_Configure_opens_one_that_polls()
        Dim hex As String = IO.Path.GetTempFileName()
        ' A minimal Intel HEX file: one data record followed by the end-of-file record.
        IO.File.WriteAllText(hex, ":0200100055AAEF" & vbLf & ":00000001FF" & vbLf)
        ' The file dialog gets the temp file; any window with an "&Ok" control is answered Ok, and
        ' any other window is left alone.
        Using answerer As New Dialog_Answerer(Sub(dlg) If dlg.Text = "Open Firmware file" Then Choose_File(dlg, hex) Else If All_Controls(dlg).Any(Function(c) c.Text = "&Ok") Then Click(dlg, "Ok"))
            Menu(Main, "tsmiLoadFirmware").PerformClick()
        End Using
        IO.File.Delete(hex)
        ' The assertions follow with no pumping, so they rely on the whole load having run inside
        ' that click.
        Assert.True(Valve.IsDisposed)
        Dim discover As Button = Find(Of Button)(Main, "btnDiscover")
        discover.PerformClick()
        Pump_Until(Function() discover.Enabled AndAlso Find(Of ListBox)(Main, "lbxDeviceListing").Items.Count = 1)
        Find(Of Button)(Main, "btnConfigure").PerformClick()
        ' A new valve window whose current mode fills shows that polling works again.
        Pump_Until(Function() Find(Of Control)(Application.OpenForms.OfType(Of Configure_Valve_Class)().Single(), "tbxCurrentMode").Text <> "")
    End Sub

    <Fact>
    Public Sub Closing_with_unsaved_changes_asks_to_discard_them()
        ' a raised height alone, then the standard and the lowered height
        For Each edits As String()() In {({({"Raised", "9.0"})}), ({({"StandardRide", "3.0"}), ({"Lowered", "-4.0"})})}
            For Each edit As String() In edits
                Type_Into("tbx" & edit(0) & "Height", edit(1))
            Next
            Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "Yes"))
                ' Yes to "Discarding Changes" hides the window rather than disposing it, so it can
                ' be shown again.
                Valve.Close()
                Pump_Until(Function() Valve.Visible = False)
                Assert.Equal({"Discarding Changes"}, answerer.Captions)
            End Using
            ' The boxes return to the valve's values, whatever was typed.
            Assert.Equal({"2.0", "10.0", "-3.0"}, {Text_Of("tbxStandardRideHeight"), Text_Of("tbxRaisedHeight"), Text_Of("tbxLoweredHeight")})
            ' Waits up to 2 s for both Store buttons to be disabled again.
            Pump_Until(Function() Not (Find(Of Button)(Valve, "btnStoreRaisedHeight").Enabled OrElse Find(Of Button)(Valve, "btnStoreLoweredHeight").Enabled), 2)
            Valve.Show()
        Next
        Assert.Equal("2.0", Stored("Ride Height"))
    End Sub
End Class
