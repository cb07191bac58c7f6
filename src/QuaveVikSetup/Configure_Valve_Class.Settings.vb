' Lets the user view, edit and upload a valve's settings (ride heights, angle direction and
' return-to-ride-height), and draws the valve-operation arrows. Data objects raise Next_Changed
' when a pending value changes and Operation when a value is received or stored; each handler
' either posts a matching _CB method to the UI thread with BeginInvoke once Has_Shown is set, or
' runs it directly before that. Store buttons check the change, then schedule a TX_Scheduler item.
' Upload_Finished reverts the datum on failure. Absolute heights are kept equal to the relative
' height plus the standard ride height.
Imports System.Text
Imports SellaLia

Partial Public Class Configure_Valve_Class
    Inherits System.Windows.Forms.Form
#Region "Settings"
    Private Sub Bool_Settings_Next_Changed_Invoke(ByVal datum As Datum_Convert_Interface) Handles Angle_Direction.Next_Changed, EnableRet2RH.Next_Changed
        If Has_Shown Then
            ' Static gives one delegate per form instance, built on first use and reused on every
            ' later post.
            Static bool_next_changed_del As New Next_Changed_Delegate(AddressOf Bool_Settings_Next_Changed_CB)
            Me.BeginInvoke(bool_next_changed_del, New Object() {datum})
        Else
            Bool_Settings_Next_Changed_CB(datum)
        End If
    End Sub
    Private Sub Bool_Settings_Next_Changed_CB(ByVal datum As Datum_Convert_Interface)
        ' Select Case True runs the first branch whose identity test matches the datum that raised
        ' the event. Any other datum does nothing.
        Select Case True
            Case datum Is EnableRet2RH
                CbEnableRet2RH.Checked = EnableRet2RH.Next_Value
                ' No store button here: a pending change is uploaded as soon as the box reflects
                ' it, and only if the upload item exists.
                If EnableRet2RH.DidChange Then
                    If IsNothing(TXSI_EnableRet2RH_Upload) = False Then
                        ' The checkbox stays disabled while the upload is in flight.
                        ' Upload_Finished re-enables it on both success and failure.
                        CbEnableRet2RH.Enabled = False  'will be enabled again when finished
                        COM_Manager.TX_Scheduler.Schedule_Item(TXSI_EnableRet2RH_Upload)
                    End If
                End If
            Case datum Is Angle_Direction
                ' A Next_Value of Clockwise checks rbAngle_Direction_C and Counter_Clockwise checks
                ' rbAngle_Direction_CC. Any other value leaves both unchecked.
                rbAngle_Direction_C.Checked = Angle_Direction.Next_Value = Raise_Direction_Enum.Clockwise
                rbAngle_Direction_CC.Checked = Angle_Direction.Next_Value = Raise_Direction_Enum.Counter_Clockwise
                ' btnStoreDirection is enabled only while the pending direction differs from the
                ' stored one, so storing or reverting greys it again.
                If Angle_Direction.DidChange Then
                    btnStoreDirection.Enabled = True
                Else
                    btnStoreDirection.Enabled = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Only Receive updates the display. Other operation types are ignored by this handler.
    ''' </summary>
    Private Sub EnableRet2RH_Operation_Invoke(ByVal datum As Datum_Convert_Interface, ByVal type As Operation_Enum) Handles EnableRet2RH.Operation
        Select Case type
            Case Operation_Enum.Receive
                If Has_Shown Then
                    Static ret2rh_operation_del As New MethodInvoker(AddressOf EnableRet2RH_Operation_CB)
                    Me.BeginInvoke(ret2rh_operation_del)
                Else
                    EnableRet2RH_Operation_CB()
                End If
        End Select
    End Sub
    Private Sub EnableRet2RH_Operation_CB()
        ' The display shows Last_Value, the value the device reported, not the pending Next_Value
        ' shown by the checkbox.
        If EnableRet2RH.Last_Value Then
            tbxEnableRet2RH_Display.Text = "Enabled"
        Else
            tbxEnableRet2RH_Display.Text = "Disabled"
        End If
    End Sub
    ''' <summary>
    ''' Two ErrorProviders are used, one showing "Ok" and one showing the error. Setting the other
    ''' to an empty string clears its icon, so only one icon shows at a time.
    ''' </summary>
    Protected Sub validate_tbx(ByVal tbx As TextBox, ByVal isvalid As Boolean, Optional ByVal ErrorString As String = "")
        If isvalid Then
            ErrorProvider_Ok.SetError(tbx, "Ok")
            ErrorProvider_Error.SetError(tbx, "")
            tbx.BackColor = Color.FromKnownColor(KnownColor.Window)
        Else
            ErrorProvider_Ok.SetError(tbx, "")
            ErrorProvider_Error.SetError(tbx, ErrorString)
            tbx.BackColor = Color.Orange
        End If
    End Sub
    Protected Sub Process_Height_TextModified(ByVal Height_Datum As SWord_F_Datum, ByVal tbx As TextBox, ByVal btn As Button)

        ' The store button is enabled only when the parsed text is valid and differs from the
        ' stored value. Invalid text always disables it and shows the datum's last error message.
        If Height_Datum.IsNextValid Then
            validate_tbx(tbx, True)
            If Height_Datum.DidChange Then
                btn.Enabled = True
            Else
                btn.Enabled = False
            End If
        Else                'If txt Not valid
            validate_tbx(tbx, False, Height_Datum.Last_Error_Message)
            btn.Enabled = False
        End If
        ' RideHeightTbxs_KeyUp only re-parses while Modified is set. Clearing it means later
        ' key-ups with no new edit, such as arrow keys, do not parse again.
        tbx.Modified = False    'Flag to process modified text - set false to prevent recursion
    End Sub
    Protected Function Height_Delta_Acceptable(ByVal Height_Setting As SWord_F_Datum) As Boolean
        Dim delta As Double
        ' Abs makes decreases count too. With Last_Value 10.0 and Next_Value 4.5 the delta is 5.5.
        ' Only a delta strictly greater than DEGREE_DELTA_WARNING asks the user, and No returns
        ' False.
        delta = System.Math.Abs(Height_Setting.Next_Value - Height_Setting.Last_Value)
        If delta > DEGREE_DELTA_WARNING Then
            Dim Changes As String = """" & Height_Setting.Name & """"
            If MessageBox.Show("The following settings have changed more than " & DEGREE_DELTA_WARNING.ToString & " degrees:" & ControlChars.NewLine & ControlChars.Tab & Changes _
            & ControlChars.NewLine & "Proceed to update?", _
            "Large change in Height Settings", _
            MessageBoxButtons.YesNo, _
            MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                Return False
            End If
        End If
        Return True
    End Function
    Protected Sub Upload_Finished_Invoke(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        ' Unlike the other handlers, this always posts to the UI thread and never runs inline,
        ' because scheduler completion can arrive on another thread.
        Static upload_finished_del As New SI_Finished_Delegate(AddressOf Upload_Finished)
        Me.BeginInvoke(upload_finished_del, New Object() {item, reason})
    End Sub
    Protected Sub Upload_Finished(ByVal item As ISI_Finished, ByVal reason As Finished_Reason_Enum)
        ' The item must be a TX_Sched_Item_Upload_Datum_Array_Class. Any other type makes CType
        ' throw InvalidCastException.
        With CType(item, TX_Sched_Item_Upload_Datum_Array_Class)
            ' A device-reported error counts as a failure even when the scheduler reports Success.
            ' The message title shows the enum name of the extended error.
            If .Extended_Request_Error <> Datumx_Error_Enum.None OrElse reason <> Finished_Reason_Enum.Success Then
                MsgBox("Error Uploading to device """ _
                        & Device_ID & """" & ControlChars.NewLine & .extended_error_message, MsgBoxStyle.OkOnly, "Error " & [Enum].GetName(GetType(Datumx_Error_Enum), .Extended_Request_Error))
                ' Each known upload item re-enables its own store control and reverts its datum,
                ' so the form shows the stored value again. An unknown item only updates the
                ' status label.
                If item Is TXSI_Angle_Direction_Upload Then
                    btnStoreDirection.Enabled = True
                    Angle_Direction.Revert()
                ElseIf item Is TXSI_LoweredHeight_Upload Then
                    btnStoreLoweredHeight.Enabled = True
                    Lowered_Height_Abs.Revert()
                ElseIf item Is TXSI_RaisedHeight_Upload Then
                    btnStoreRaisedHeight.Enabled = True
                    Raised_Height_Abs.Revert()
                ElseIf item Is TXSI_StandardRideHeight_Upload Then
                    btnStoreStandardRideHeight.Enabled = True
                    Standard_RH.Revert()
                ElseIf item Is TXSI_EnableRet2RH_Upload Then
                    cbEnableRet2RH.Enabled = True
                    EnableRet2RH.Revert()
                End If
                lblStatus_Warning.Text = "Update failed"
                lblStatus_Warning.BackColor = Color.OrangeRed
            Else    'Finished successfully...
                If item Is TXSI_EnableRet2RH_Upload Then
                    cbEnableRet2RH.Enabled = True   'Re-enable, as  per comment above
                End If
                lblStatus_Warning.Text = "Update completed"
                lblStatus_Warning.BackColor = Color.LightGreen
            End If
        End With
    End Sub
    ''' <summary>
    ''' Enter stores the edited height. Any other key re-parses the text into its datum, which
    ''' raises Next_Changed and drives validation and button state.
    ''' </summary>
    Protected Sub RideHeightTbxs_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxStandardRideHeight.KeyUp, tbxRaisedHeight.KeyUp, tbxLoweredHeight.KeyUp
        Select Case e.KeyCode
            Case Keys.Enter
                Select Case True
                    Case sender Is tbxStandardRideHeight
                        ' Enter stores only when the text is valid and the store button is
                        ' enabled, the same gate a mouse click faces. The click handlers do not
                        ' use sender or e, so passing the textbox and Nothing is harmless.
                        If Standard_RH.IsNextValid Then
                            If btnStoreStandardRideHeight.Enabled Then
                                btnStoreStandardRideHeight_Click(sender, Nothing)
                            End If
                        End If
                    Case sender Is tbxRaisedHeight
                        If Raised_Height_Abs.IsNextValid Then
                            If btnStoreRaisedHeight.Enabled Then
                                btnStoreRaisedHeight_Click(sender, Nothing)
                            End If
                        End If
                    Case sender Is tbxLoweredHeight
                        If Lowered_Height_Abs.IsNextValid Then
                            If btnStoreLoweredHeight.Enabled Then
                                btnStoreLoweredHeight_Click(sender, Nothing)
                            End If
                        End If
                End Select
            Case Else
                ' The text is parsed only when the user actually edited the box since the last
                ' processing.
                Select Case True
                    'If txt modified, Then attempt to process
                    Case sender Is tbxStandardRideHeight
                        If tbxStandardRideHeight.Modified Then
                            Standard_RH.FromString(tbxStandardRideHeight.Text)
                        End If
                    Case sender Is tbxRaisedHeight
                        If tbxRaisedHeight.Modified Then
                            Raised_Height_Abs.FromString(tbxRaisedHeight.Text)
                        End If
                    Case sender Is tbxLoweredHeight
                        If tbxLoweredHeight.Modified Then
                            Lowered_Height_Abs.FromString(tbxLoweredHeight.Text)
                        End If
                End Select
        End Select
    End Sub
    Protected Sub btnStoreStandardRideHeight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreStandardRideHeight.Click
        ' The relatives are set so the absolute raised and lowered heights stay where they are.
        ' With Raised_Height_Abs.Last_Value 15 and a new standard of 12, Raised_Height_Rel becomes
        ' 3, and 12 + 3 still gives 15 once the standard is stored.
        If Height_Delta_Acceptable(Standard_RH) Then    'if change in Std_RH too great, revert to previous value and exit
            'Set Relatives to difference from current setting (the one that's changing)
            Raised_Height_Rel.Next_Value = Raised_Height_Abs.Last_Value - Standard_RH.Next_Value
            Lowered_Height_Rel.Next_Value = Lowered_Height_Abs.Last_Value - Standard_RH.Next_Value
            COM_Manager.TX_Scheduler.Schedule_Item(TXSI_StandardRideHeight_Upload)
            btnStoreStandardRideHeight.Enabled = False
        Else
            Standard_RH.Revert()
            'Scenario Error: Lowered & Raised Height not updated here. Updating RH in turn should invoke update of H & L
        End If
    End Sub
    Protected Sub btnStoreRaisedHeight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreRaisedHeight.Click
        ' The value is committed before the upload is scheduled. If the upload fails,
        ' Upload_Finished reverts it and re-enables the button.
        If Height_Delta_Acceptable(Raised_Height_Abs) Then
            Raised_Height_Abs.Commit()
            COM_Manager.TX_Scheduler.Schedule_Item(TXSI_RaisedHeight_Upload)
            btnStoreRaisedHeight.Enabled = False
        Else
            ' After declining, the text box is rewritten from the reverted datum so it no longer
            ' shows the rejected text.
            Raised_Height_Abs.Revert()
            tbxRaisedHeight.Text = Raised_Height_Abs.ToString
        End If
    End Sub
    Protected Sub btnStoreLoweredHeight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreLoweredHeight.Click
        If Height_Delta_Acceptable(Lowered_Height_Abs) Then
            Lowered_Height_Abs.Commit()
            COM_Manager.TX_Scheduler.Schedule_Item(TXSI_LoweredHeight_Upload)
            btnStoreLoweredHeight.Enabled = False
        Else
            Lowered_Height_Abs.Revert()
            tbxLoweredHeight.Text = Lowered_Height_Abs.ToString
        End If
    End Sub
    ''' <summary>
    ''' Valid only once configuration has completed and every absolute ride height holds a valid
    ''' pending value. Any invalid height short-circuits to False.
    ''' </summary>
    Protected Function Values_valid() As Boolean
        If Configure_Status <> Configure_Valve_Enum.Configure_Valve_Complete Then
            Return False
        End If
        For Each datum In All_Ride_Heights_Abs
            If datum.IsNextValid = False Then Return False
        Next
        Return True
    End Function
    Protected Function Any_field_Changed() As Boolean
        ' True as soon as any writable datum or absolute height has an unstored edit.
        For Each itm As Datum_Convert_Interface In WritableData.Concat(All_Ride_Heights_Abs)
            If itm.DidChange Then Return True
        Next
        Return False
    End Function
    Public Sub Recalibrate_Valve()
        Dim stds_height As Double
        'determine desired std ride height
        stds_height = Standard_RH.Last_Value
        'create Recalibration window, passing desired std height as parameter
        ' -- which brings up Cab & Actuator setup forms)
        Dim Dlg As New frmAngCenterCal(SI_Continuous, Angle_Center, COM_Manager, Convert.ToSingle(stds_height))  'This will only work if the Cab level has not marked Recal complete
        ' The dialog's StartPosition is Manual, so the modal dialog opens 10 pixels right of and
        ' below this form.
        Dlg.SetDesktopLocation(Me.DesktopLocation.X + 10, Me.DesktopLocation.Y + 10)
        ' ShowDialog blocks until the dialog closes, so Dispose runs only after the user finishes
        ' recalibrating.
        Dlg.ShowDialog()
        Dlg.Dispose()
    End Sub
    Protected Sub Heights_Next_Changed_Invoke(ByVal datum As Datum_Convert_Interface) Handles Standard_RH.Next_Changed, Raised_Height_Abs.Next_Changed, Lowered_Height_Abs.Next_Changed
        ' Same marshalling pattern as the boolean settings: posted once shown, run inline while
        ' the form is being set up.
        If Has_Shown Then
            Static heights_next_changed_del As New Next_Changed_Delegate(AddressOf Heights_Next_Changed_CB)
            Me.BeginInvoke(heights_next_changed_del, New Object() {datum})
        Else
            Heights_Next_Changed_CB(datum)
        End If
    End Sub
    ''' <summary>
    ''' Only the three absolute/standard heights are routed here. Relative heights never raise this
    ''' event, so they have no branch.
    ''' </summary>
    Protected Sub Heights_Next_Changed_CB(ByVal datum As Datum_Convert_Interface)
        Select Case True
            Case datum Is Standard_RH
                Process_Height_TextModified(Standard_RH, tbxStandardRideHeight, btnStoreStandardRideHeight)
            Case datum Is Raised_Height_Abs
                Process_Height_TextModified(Raised_Height_Abs, tbxRaisedHeight, btnStoreRaisedHeight)
            Case datum Is Lowered_Height_Abs
                Process_Height_TextModified(Lowered_Height_Abs, tbxLoweredHeight, btnStoreLoweredHeight)
        End Select
    End Sub
    Private Sub Heights_Operation_Invoke(ByVal datum As Datum_Convert_Interface, ByVal op As Operation_Enum) Handles Standard_RH.Operation, Raised_Height_Rel.Operation, Lowered_Height_Rel.Operation, Raised_Height_Abs.Operation, Lowered_Height_Abs.Operation
        ' Heights_Op_Result holds the IAsyncResult of the last posted Heights_Operation_CB. It is
        ' Nothing until the first post.
        If IsNothing(Heights_Op_Result) = False Then
            ' Setting one height raises Operation on its partner (absolute and relative), so wait
            ' for the previously queued GUI update to finish before recomputing values here. On the
            ' UI thread the update is only queued behind: Mono's EndInvoke would wait forever there.
            If Heights_Op_Result.IsCompleted = False AndAlso InvokeRequired Then    'prevent reentrace: Heights interact (pairwise) when setting them, due to the relative/absolute relationship.
                EndInvoke(Heights_Op_Result)
            End If
        End If
        ' The invariant is Abs = Rel + Standard. With Standard 10, Raised_Height_Rel 5 and
        ' Lowered_Height_Rel -4, a Standard_RH operation sets the absolutes to 15 and 6. An
        ' absolute operation recomputes its relative, and a relative operation recomputes and
        ' commits its absolute.
        Select Case True
            Case datum Is Standard_RH
                'Create absolutes relative to new standard to emulate upload complete from device.
                Raised_Height_Abs.Last_Value = Raised_Height_Rel.Last_Value + Standard_RH.Last_Value
                Lowered_Height_Abs.Last_Value = Lowered_Height_Rel.Last_Value + Standard_RH.Last_Value
            Case datum Is Raised_Height_Abs
                Raised_Height_Rel.Next_Value = Raised_Height_Abs.Last_Value - Standard_RH.Last_Value
            Case datum Is Raised_Height_Rel
                Raised_Height_Abs.Next_Value = Raised_Height_Rel.Last_Value + Standard_RH.Last_Value
                Raised_Height_Abs.Commit()
            Case datum Is Lowered_Height_Abs
                Lowered_Height_Rel.Next_Value = Lowered_Height_Abs.Last_Value - Standard_RH.Last_Value
            Case datum Is Lowered_Height_Rel
                Lowered_Height_Abs.Next_Value = Lowered_Height_Rel.Last_Value + Standard_RH.Last_Value
                Lowered_Height_Abs.Commit()
        End Select

        If Has_Shown Then
            Static heights_operation_del As New Operation_Delegate(AddressOf Heights_Operation_CB)
            'make sure result goes into callback queue (req from non-UI thread)
            Heights_Op_Result = Me.BeginInvoke(heights_operation_del, New Object() {datum, op})
        Else
            Heights_Operation_CB(datum, op)
        End If
    End Sub

    ''' <summary>
    ''' Relative heights have no text box, so their operations refresh nothing here. Their partner
    ''' absolute refreshes it instead.
    ''' </summary>
    Private Sub Heights_Operation_CB(ByVal datum As Datum_Convert_Interface, ByVal op As Operation_Enum)
        Select Case True
            ' A new standard moves both absolutes, so all three boxes are rewritten and
            ' revalidated.
            Case datum Is Standard_RH
                'Update GUI
                tbxStandardRideHeight.Text = Standard_RH.ToString
                Process_Height_TextModified(Standard_RH, tbxStandardRideHeight, btnStoreStandardRideHeight)
                tbxRaisedHeight.Text = Raised_Height_Abs.ToString
                Process_Height_TextModified(Raised_Height_Abs, tbxRaisedHeight, btnStoreRaisedHeight)
                tbxLoweredHeight.Text = Lowered_Height_Abs.ToString
                Process_Height_TextModified(Lowered_Height_Abs, tbxLoweredHeight, btnStoreLoweredHeight)
            Case datum Is Raised_Height_Abs
                tbxRaisedHeight.Text = Raised_Height_Abs.ToString
                Process_Height_TextModified(Raised_Height_Abs, tbxRaisedHeight, btnStoreRaisedHeight)
            Case datum Is Lowered_Height_Abs
                tbxLoweredHeight.Text = Lowered_Height_Abs.ToString
                Process_Height_TextModified(Lowered_Height_Abs, tbxLoweredHeight, btnStoreLoweredHeight)
        End Select
    End Sub
    ''' <summary>
    ''' Disabled radio buttons are also drawn with gray text.
    ''' </summary>
    Public Sub Angle_Dir_Buttons_Enable_Disable(ByVal Enable As Boolean)
        If Enable Then
            rbAngle_Direction_C.Enabled = True
            rbAngle_Direction_C.ForeColor = Color.Black
            rbAngle_Direction_CC.Enabled = True
            rbAngle_Direction_CC.ForeColor = Color.Black
        Else
            rbAngle_Direction_C.Enabled = False
            rbAngle_Direction_C.ForeColor = Color.Gray
            rbAngle_Direction_CC.Enabled = False
            rbAngle_Direction_CC.ForeColor = Color.Gray
        End If
    End Sub
    ''' <summary>
    ''' With Enable False, the store buttons are hidden rather than disabled, and the height boxes
    ''' can't be edited, so no height or direction can be stored from this form.
    ''' </summary>
    Public Sub Angle_Set_Enable_Disable(ByVal Enable As Boolean)
        If Enable Then
            btnStoreStandardRideHeight.Visible = True
            btnStoreRaisedHeight.Visible = True
            btnStoreLoweredHeight.Visible = True
            btnStoreDirection.Visible = True
            tbxStandardRideHeight.Enabled = True
            tbxRaisedHeight.Enabled = True
            tbxLoweredHeight.Enabled = True
        Else
            btnStoreStandardRideHeight.Visible = False
            btnStoreRaisedHeight.Visible = False
            btnStoreLoweredHeight.Visible = False
            btnStoreDirection.Visible = False
            tbxStandardRideHeight.Enabled = False
            tbxRaisedHeight.Enabled = False
            tbxLoweredHeight.Enabled = False
        End If
    End Sub
    Public Sub Override_Button_Show_Hide(ByVal Enable As Boolean)
        If Enable Then
            rbCabControlOverride.Visible = True
        Else
            rbCabControlOverride.Visible = False
        End If
    End Sub
    Public Sub Return_2_RH_CB_Show_Hide(ByVal Enable As Boolean)
        If Enable Then
            cbEnableRet2RH.Visible = True
        Else
            ' Hiding the box first forces it checked, so Ret2RH is shown as enabled whenever the
            ' user can't change it.
            cbEnableRet2RH.CheckState = CheckState.Checked
            cbEnableRet2RH.Visible = False
        End If
    End Sub
    Protected Sub Configure_Valve_Class_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Continuous queries are ignored while the form is hidden and resume whenever it is shown.
        SI_Continuous.Ignore = Not Me.Visible       'Only run queries if visible
        If Me.Visible Then
            Close_Flags.Clear()     'clear status flags if being opened.
        End If
    End Sub
    Public Sub Update_COM_Status(ByVal pc_accepted_bytes As Double, ByVal pc_Response_OnTime As Double)
        ' Nothing is posted while hidden. The callback checks Visible again because the form may
        ' hide before the posted call runs.
        If Me.Visible Then
            Me.BeginInvoke(New Update_COM_Status_Del(AddressOf Update_COM_Status_CB), pc_accepted_bytes, pc_Response_OnTime)
        End If
    End Sub
    Protected Sub Update_COM_Status_CB(ByVal pc_accepted_bytes As Double, ByVal pc_Response_OnTime As Double)
        Dim SB As New StringBuilder
        If Me.Visible Then
            SB.Append("Accepted Bytes: ")
            ' A negative percentage shows the placeholder "---.--". For example, 97.5 shows as
            ' "97.50". The on-time value has no placeholder and is always formatted.
            If pc_accepted_bytes >= 0.0 Then
                SB.Append(pc_accepted_bytes.ToString("F2"))
            Else
                SB.Append("---.--")
            End If
            SB.Append("%,    ")
            SB.Append(ControlChars.Tab)
            SB.Append("On-time Response ")
            SB.Append(pc_Response_OnTime.ToString("F2"))
            SB.Append("%")
            lblCOMStatus.Text = SB.ToString
        End If
    End Sub
#End Region
#Region "Triangle"
#Region "GBox Triangle"
    Protected Sub gbValve_Operation_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles gbValve_Operation.Paint
        ' Each Height_Enum value is drawn once per paint. The one matching Next_Height_Current is
        ' filled black and the rest white, so exactly one arrow looks selected when it matches a
        ' value.
        For Each mode As Height_Enum In [Enum].GetValues(GetType(Height_Enum))
            If mode = Next_Height_Current Then
                Fill_Arrow(e.Graphics, Brushes.Black, mode)
            Else
                Fill_Arrow(e.Graphics, Brushes.White, mode)
            End If
        Next
    End Sub
    Protected Sub Fill_Arrow(ByVal graphicshandle As Graphics, ByVal Brush As Brush, ByVal Mode As Height_Enum)
        Dim Points As PointF()
        ' Each mode uses a fixed point array. A value outside Up, Level and Down throws, so new
        ' enum members need their own points here.
        Select Case Mode
            Case Height_Enum.Up
                Points = up_arrow_points
            Case Height_Enum.Level
                Points = middle_points
            Case Height_Enum.Down
                Points = down_arrow_points
            Case Else
                Throw New ApplicationException("Unrecognized Mode in Fill_Arrow()")
        End Select
        ' The fill comes first, then ArrowPen outlines it. DrawLines joins consecutive points
        ' only, so the outline closes only if the array repeats its first point.
        graphicshandle.FillPolygon(Brush, Points)
        graphicshandle.DrawLines(ArrowPen, Points)
    End Sub
#End Region
#End Region
    Public Sub Update_Flag_Field(ByRef flag_field As TextBox, ByVal value As Boolean)
        If value Then
            ' True shows green. False restores the default control background, not white.
            flag_field.BackColor = Color.Green
        Else
            flag_field.BackColor = Color.FromKnownColor(KnownColor.Control)
        End If
    End Sub
    Public Sub Clear_COM_Status()
        If Me.Visible Then
            ' Like Update_COM_Status, the clear is posted only while visible, and the callback
            ' checks visibility again before clearing the label.
            Me.BeginInvoke(New MethodInvoker(AddressOf Clear_COM_Status_CB))
        End If
    End Sub
    Public Sub Clear_COM_Status_CB()
        If Me.Visible Then
            lblCOMStatus.Text = ""
        End If
    End Sub
End Class
