' Declares the designer-managed half of a Windows Forms partial class for configuring a valve: its
' Dispose override, the controls wired with WithEvents, and the fields the rest of the class works
' with. One COM_485_Class instance is held in a Shared field, so every instance of the form uses
' the same serial manager and its events. Transmit schedule items for uploads, downloads and
' send-once commands sit beside the NVM and datum fields they carry.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports SellaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Configure_Valve_Class
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base form is still disposed even if disposing the
        ' component container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing True); when
            ' reached from finalization, managed objects are left untouched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in the class handle these controls' events with Handles clauses, and
    ''' reassigning a field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents ErrorProvider_Error As System.Windows.Forms.ErrorProvider
    Friend WithEvents rbMoveToLowered As System.Windows.Forms.RadioButton
    Friend WithEvents rbMoveToStandard As System.Windows.Forms.RadioButton
    Friend WithEvents rbMoveToRaised As System.Windows.Forms.RadioButton
    Friend WithEvents gbVehControl As System.Windows.Forms.GroupBox
    Friend WithEvents gbCabControl As System.Windows.Forms.GroupBox
    Friend WithEvents rbCabControlOverride As System.Windows.Forms.RadioButton
    Friend WithEvents rbCabControlNormal As System.Windows.Forms.RadioButton
    Friend WithEvents pbCabControlImg As System.Windows.Forms.PictureBox
    Friend WithEvents gbxModeOverride As System.Windows.Forms.GroupBox
    Friend WithEvents tbxModeOvrdJ1939 As System.Windows.Forms.TextBox
    Friend WithEvents tbxModeOvrdDatalink As System.Windows.Forms.TextBox
    Friend WithEvents lblCOMStatus As System.Windows.Forms.ToolStripStatusLabel

    Public Event FormNotClosing As FormNotClosing_Delegate

    Protected Const Source_File_Debug_ID As String = "Configure_Valve: "
    Protected Const DEGREE_DELTA_WARNING As Double = 2
    ''' <summary>
    ''' Because this field is Shared, assigning it from any instance replaces the manager for all
    ''' open instances, and Handles COM_Manager methods follow the new object.
    ''' </summary>
    Friend Shared WithEvents COM_Manager As COM_485_Class
    Public Device_ID As ID_types_e
    Protected TXSI_Angle_Direction_Upload As TX_Sched_Item_Upload_Datum_Array_Class
    Protected TXSI_LoweredHeight_Upload As TX_Sched_Item_Upload_Datum_Array_Class
    Protected TXSI_RaisedHeight_Upload As TX_Sched_Item_Upload_Datum_Array_Class
    Protected TXSI_StandardRideHeight_Upload As TX_Sched_Item_Upload_Datum_Array_Class
    Protected TXSI_EnableRet2RH_Upload As TX_Sched_Item_Upload_Datum_Array_Class

    Private Close_Flags As Close_Flags_Struct
    Private cbEnableRet2RH_setchecked As Boolean
    ''' <summary>
    ''' Keeps the IAsyncResult of a pending asynchronous operation so its completion can be checked
    ''' after the call returns.
    ''' </summary>
    Private Heights_Op_Result As IAsyncResult
    'Variable related to drawing the height presets
    Private Center_Top As PointF
    Private up_arrow_points As PointF()
    Private middle_points As PointF()
    Private down_arrow_points As PointF()
    Private ArrowPen As New Pen(Color.Black)

    'Variable to store previous valve mode
    Private Last_PP_Message As SV_Process_Packet_Message
    Private OFF_BACKCOLOR As Color
    Private ENGINERUNNING_BACKCOLOR As Color
    Private DUMPSWITCH_BACKCOLOR As Color
    Private RAISESWITCH_BACKCOLOR As Color
    Private FAULT_BACKCOLOR As Color
    ''' <summary>
    ''' Dim at class level declares a Private field.
    ''' </summary>
    Dim Next_Height_Current As Height_Enum

    ''' <summary>
    ''' Created empty with the form, so lookups find nothing until entries are added.
    ''' </summary>
    Protected Index_to_Faultcodes_Dict As New Dictionary(Of Integer, Faultcodes_Enum)
    ''' <summary>
    ''' Each SV_Command_Message is paired with a send-once schedule item, one pair for requesting a
    ''' system mode and one for exiting it.
    ''' </summary>
    Protected Set_Req_System_Mode_Packet As SV_Command_Message
    Protected TXSI_Set_Req_System_Mode As TX_Sched_Item_Send_Once_Class
    Protected Exit_System_Mode_Packet As SV_Command_Message
    Protected TXSI_Exit_System_Mode As TX_Sched_Item_Send_Once_Class
    Protected Undo_Mode_Override As Undo_Mode_Ovrd_Form

    Protected cab_control_mode As Cab_Control_Enum

    Public NVM As NVM_List
    Public NVM_Version As UWord_Datum
    Public Dump_Spd_Limit As Datum_Convert_Interface
    Public Serial_Number As Datum_Convert_Interface
    Public Mfg_Week_Year As Datum_Convert_Interface
    Public Board_Lot As Datum_Convert_Interface
    Public Board_PN As Datum_Convert_Interface
    Public Software_PN As Datum_Convert_Interface
    Public Software_Suffix As Datum_Convert_Interface
    Public Valve_PN As Datum_Convert_Interface
    Public Valve_Suffix As Datum_Convert_Interface
    Public Lever_Length As Datum_Convert_Interface

    Public WritableData As Datum_Convert_Interface()

    'General framework:
    'Stored values

    Protected All_Ride_Heights_Abs As Datum_Convert_Interface()
    Protected All_Ride_Heights_Rel As Datum_Convert_Interface()

    Protected Angle_Center As UWord_Datum
    ''' <summary>
    ''' These are download items, unlike the TXSI upload items above, though both kinds are typed as
    ''' datum-array schedule items.
    ''' </summary>
    Protected NVM_Version_SI As TX_Sched_Item_Download_to_Datum_Array_Class
    Protected NVM_SI As TX_Sched_Item_Download_to_Datum_Array_Class
End Class
