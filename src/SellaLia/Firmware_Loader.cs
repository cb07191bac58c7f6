/*
 * Runs a modal dialog that writes a chosen hex firmware image to a device through the ds30Loader
 * library, over the port held by a COM_485_Class. When shown, it asks for the file and parses it.
 * Unless the target is the diagnostic computer, it first schedules a reset command on the port's
 * scheduler. Once that completes, the port is closed, and its COM_Closed event starts a worker
 * thread that does the write. Loader events are posted to the UI thread to update the label and
 * bar. Finishing reopens a closed port, may wait for the device to answer, and then sets the
 * dialog result.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using ds30Loader;

namespace SellaLia
{
	public partial class Firmware_Loader : Form
	{
		internal Label lblStatus;

		internal Button btnProgress;

		internal ProgressBar pbLoad;

		internal TextBox tbxFilePath;

		internal Label Label2;

		internal TextBox tbxCOMPort;

		internal Label Label1;

		private IContainer components;

		/// <summary>
		/// Full path of the hex file picked in Firmware_Loader_Shown.
		/// </summary>
		protected string theFilename;

		/// <summary>
		/// Starting folder for the file dialog. It is replaced by the folder of the picked file,
		/// which is also handed to clsds30Loader.Initialize.
		/// </summary>
		protected string theDirPath;

		/// <summary>
		/// Must be set through COM_485 before the dialog is shown, since Firmware_Loader_Shown
		/// reads its port. Finished_Callback clears it, so each showing needs it set again.
		/// </summary>
		protected COM_485_Class COM_Manager;

		protected string LastCOM_Port_Name;

		/// <summary>
		/// -1 means keep the default position; the dialog is moved only when both desktopx and
		/// desktopy are set.
		/// </summary>
		protected int desktopx;

		protected int desktopy;

		protected bool bParseResult;

		protected clsds30Device objDevice;

		protected clsds30Hex objHex;

		protected clsds30ParseSettings objParserSettings;

		protected clsds30Settings objds30Settings;

		protected clsds30Events.ds30EventDelegate ds30Event_handler;

		/// <summary>
		/// Arguments for clsds30Loader.WriteDevice: device, parsed hex, settings, 0 and true. They
		/// are built in Firmware_Loader_Shown and passed when the worker starts.
		/// </summary>
		protected object[] Param_object;

		/// <summary>
		/// Created in Firmware_Loader_Shown but started only in Scheduler_Exited_CB, after the port
		/// has been closed.
		/// </summary>
		protected Thread workerthread;

		/// <summary>
		/// Decides what a click on btnProgress does: abort the write, or close with OK.
		/// </summary>
		protected Button_State_Enum btnProgress_state;

		/// <summary>
		/// A Next_ID of Diagnostic_Computer means there is no device to reset before the load and
		/// none to wait for after it.
		/// </summary>
		protected SV_Command_Message Command_Message_Packet;

		protected SV_Empty_Protocol_Message Protocol_Message_Packet;

		protected TX_Sched_Item_Send_Once_Class TX_ResetController;

		protected TX_Sched_Item_Send_Continuous_Class TX_WaitOnController;

		/// <summary>
		/// Supplied by the caller and may be null. Ignore_485 runs before the reset, and Close_485
		/// replaces setShutdown for closing the port.
		/// </summary>
		protected MethodInvoker Close_485;

		protected MethodInvoker Ignore_485;

		/// <summary>
		/// Kept so that the handler added to COM_Closed can be removed again.
		/// </summary>
		protected MethodInvoker COM_Closed_del;

		/// <summary>
		/// Result chosen by Finish and applied later by Finished_Callback.
		/// </summary>
		protected DialogResult Finished_result;

		protected bool _COM_Reopened;

		protected MethodInvoker TX_ResetController_del;

		protected MethodInvoker Indicate_Load_Start_del;

		protected clsds30Events.ds30EventDelegate ds30LoaderEventHandler_del;

		/// <summary>
		/// Shared by all instances, so the library is set up once per process after a success; a
		/// failed setup is retried on the next showing.
		/// </summary>
		protected static bool bds30LoaderInitializeResult = false;

		public COM_485_Class COM_485
		{
			get
			{
				return this.COM_Manager;
			}
			set
			{
				this.COM_Manager = value;
			}
		}

		public string COM_Port_Name
		{
			get
			{
				return this.LastCOM_Port_Name;
			}
		}

		public string DirPath
		{
			get
			{
				return this.theDirPath;
			}
			set
			{
				this.theDirPath = value;
			}
		}

		public int Desktop_X
		{
			get
			{
				return this.desktopx;
			}
			set
			{
				this.desktopx = value;
			}
		}

		public int Desktop_Y
		{
			get
			{
				return this.desktopy;
			}
			set
			{
				this.desktopy = value;
			}
		}

		public bool COM_Reopened
		{
			get
			{
				return this._COM_Reopened;
			}
		}

		/// <summary>
		/// Undefined maps to Diagnostic_Computer and leaves the command's targets as they were. Any
		/// other id becomes the next hop and the only target.
		/// </summary>
		public void set_device([In] ID_types_e device_id)
		{
			if (device_id == ID_types_e.Undefined)
			{
				this.Command_Message_Packet.Next_ID = ID_types_e.Diagnostic_Computer;
				this.Protocol_Message_Packet.Next_ID = ID_types_e.Diagnostic_Computer;
			}
			else
			{
				this.Command_Message_Packet.Next_ID = device_id;
				ID_types_e[] targets = new ID_types_e[1];
				targets[0] = device_id;
				this.Command_Message_Packet.Set_Targets(targets);
				this.Protocol_Message_Packet.Next_ID = device_id;
			}
		}

		public void clear_device()
		{
			this.set_device(ID_types_e.Undefined);
		}

		private void DisposeComponents()
		{
			if (this.components != null)
			{
				this.components.Dispose();
			}
		}

		/// <summary>
		/// DirPath seeds the file dialog. If InitializeComponent or the event wiring throws, the
		/// finally block disposes the half-built form.
		/// </summary>
		public Firmware_Loader(string DirPath, MethodInvoker _Ignore_485, MethodInvoker _Close_485)
		{
			this.theFilename = null;
			this.theDirPath = DirPath;
			this.COM_Manager = null;
			this.LastCOM_Port_Name = null;
			this.desktopx = -1;
			this.desktopy = -1;
			this.bParseResult = false;
			this.objDevice = null;
			this.objHex = new clsds30Hex();
			this.objParserSettings = new clsds30ParseSettings();
			this.objds30Settings = new clsds30Settings();
			this.ds30Event_handler = null;
			this.btnProgress_state = Button_State_Enum.Cancel;
			this.Command_Message_Packet = new SV_Command_Message(ID_types_e.QuaveVik_main_board_revC, Protocol_Option_Bits_e.RTS_high, cmnd_type_e.Select_Command);
			this.Protocol_Message_Packet = new SV_Empty_Protocol_Message(ID_types_e.QuaveVik_main_board_revC, Protocol_Option_Bits_e.RTS_high);
			this.TX_ResetController = new TX_Sched_Item_Send_Once_Class(this.Command_Message_Packet);
			this.TX_WaitOnController = new TX_Sched_Item_Send_Continuous_Class(this.Protocol_Message_Packet);
			this.Close_485 = _Close_485;
			this.Ignore_485 = _Ignore_485;
			this.COM_Closed_del = null;
			this._COM_Reopened = false;
			this.TX_ResetController_del = new MethodInvoker(this.TX_ResetController_failed);
			this.Indicate_Load_Start_del = new MethodInvoker(this.Indicate_Load_Start);
			this.ds30LoaderEventHandler_del = new clsds30Events.ds30EventDelegate(this.ds30LoaderEventHandler);
			bool initialized = false;
			try
			{
				this.InitializeComponent();
				this.TX_ResetController.Finished += new SI_Finished_Delegate(this.LoadFirmware_CB_Invoke);
				this.TX_WaitOnController.Rx += new Rx_delegate(this.WaitOnController_Rx);
				this.TX_WaitOnController.Finished += new SI_Finished_Delegate(this.WaitOnController_CB_Invoke);
				initialized = true;
			}
			finally
			{
				if (!initialized)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Called by the scheduler when the reset command ends, or directly from
		/// Firmware_Loader_Shown. The COM_Closed handler is attached before the port is asked to
		/// close, so the closing cannot be missed.
		/// </summary>
		protected void LoadFirmware_CB_Invoke(ISI_Finished Tx_Scheduler_Item, Finished_Reason_Enum reason)
		{
			if (reason == Finished_Reason_Enum.Completed)
			{
				this.COM_Closed_del = new MethodInvoker(this.Scheduler_Exited_CB);
				this.COM_Manager.COM_Closed += this.COM_Closed_del;
				if (this.Close_485 == null)
				{
					this.COM_Manager.setShutdown();
				}
				else
				{
					this.Close_485.Invoke();
				}
			}
			else
			{
				// Any other reason reports the failure, posted to the UI thread because it shows a
				// message box.
				this.BeginInvoke(this.TX_ResetController_del);
			}
		}

		protected void TX_ResetController_failed()
		{
			MessageBox.Show(this, "Failed to send a command for resetting the device", "COM Port Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			this.Finish(DialogResult.Cancel);
		}

		/// <summary>
		/// Runs when the port has closed, leaving the port free for the loader's own connection at
		/// 38400 baud.
		/// </summary>
		protected void Scheduler_Exited_CB()
		{
			this.workerthread.Start(this.Param_object);
			this._COM_Reopened = false;
			// Detaching stops a later closing from calling Start again on the same thread, which
			// would throw.
			this.COM_Manager.COM_Closed -= this.COM_Closed_del;
			this.COM_Closed_del = null;
			// The button is enabled only now, so Cancel's Join always meets a started thread.
			this.BeginInvoke(this.Indicate_Load_Start_del);
		}

		protected void WriteDevice_relaxed(object obj)
		{
			// Entry point of the worker thread; it unpacks Param_object for the loader.
			clsds30Loader.WriteDevice((object[])obj);
		}

		protected void Indicate_Load_Start()
		{
			this.btnProgress.Enabled = true;
		}

		protected void ds30LoaderEventHandler_Invoke(object obj, clsds30EventArgs e)
		{
			// Loader events arrive on the worker thread. Once the dialog has a result, they are
			// dropped instead of being posted.
			if (this.DialogResult == DialogResult.None)
			{
				object[] args = new object[]
				{
					obj,
					e
				};
				this.BeginInvoke(this.ds30LoaderEventHandler_del, args);
			}
		}

		// Shows the loader's progress: the operation started, the bar, a failure's message; the
		// end of a good load turns the button to Ok.
		protected void ds30LoaderEventHandler(object obj, clsds30EventArgs e)
		{
			string optext = null;
			// Operations unknown to OperationText are ignored.
			if (!this.OperationText(e.operation, ref optext))
			{
				return;
			}
			if (e.eventType == clsds30EventArgs.EventType.Failed)
			{
				this.lblStatus.Text = optext + ": " + e.message;
				return;
			}
			if (e.eventType == clsds30EventArgs.EventType.Started)
			{
				this.lblStatus.Text = optext;
			}
			// Started, Success and other events all move the bar to the value the loader reports.
			this.pbLoad.Value = e.value;
			if (e.eventType == clsds30EventArgs.EventType.Success && e.operation == clsds30EventArgs.OperationType.WriteData)
			{
				this.lblStatus.Text = "Firmware loaded";
				this.set_btnProgress(Button_State_Enum.Ok);
			}
		}

		/// <summary>
		/// Gives the status text for a loader operation. It returns false for any operation not
		/// listed.
		/// </summary>
		protected bool OperationText([In] Enum operation, ref string optext)
		{
			switch ((clsds30EventArgs.OperationType)operation)
			{
			case clsds30EventArgs.OperationType.ValidateImage:
				optext = "Validating the firmware file";
				break;
			case clsds30EventArgs.OperationType.ParseHexFile:
				optext = "Parsing the firmware file";
				break;
			case clsds30EventArgs.OperationType.OpenHexFile:
				optext = "Opening the firmware file";
				break;
			case clsds30EventArgs.OperationType.Reset:
				optext = "Resetting the Device";
				break;
			case clsds30EventArgs.OperationType.FindBootloader:
				optext = "Finding the bootloader";
				break;
			case clsds30EventArgs.OperationType.WriteData:
				optext = "Writing to device";
				break;
			case clsds30EventArgs.OperationType.WriteConfigData:
				optext = "Writing config to device";
				break;
			case clsds30EventArgs.OperationType.WriteEepromData:
				optext = "Writing EEPROM to device";
				break;
			case clsds30EventArgs.OperationType.WriteFlashData:
				optext = "Writing Flash to device";
				break;
			default:
				return false;
			}
			Debug.Print("Operation: " + optext + "\n");
			return true;
		}

		/// <summary>
		/// Other states change only the stored state, not the caption.
		/// </summary>
		protected void set_btnProgress([In] Button_State_Enum state)
		{
			switch (state)
			{
			case Button_State_Enum.Ok:
				this.btnProgress.Text = "&Ok";
				break;
			case Button_State_Enum.Cancel:
				this.btnProgress.Text = "&Cancel";
				break;
			}
			this.btnProgress_state = state;
		}

		/// <summary>
		/// Unsubscribes from loader events first, so no more updates are queued. It reopens the
		/// port if an earlier step closed it; otherwise it ends the dialog at once.
		/// </summary>
		protected void Finish(DialogResult result)
		{
			if (this.ds30Event_handler != null)
			{
				clsds30Events.ds30Event -= this.ds30Event_handler;
				this.ds30Event_handler = null;
			}
			this.Finished_result = result;
			COM_485_Class com_manager = this.COM_Manager;
			if (com_manager != null)
			{
				COM_Resource com = com_manager.COM;
				// The port is closed after a reset and load. If COM_Manager is already null, the
				// dialog ends straight away.
				if (com != null && !com.ComPort_Opened())
				{
					this.Reestablish_COM();
					return;
				}
			}
			this.Finished_Callback();
		}

		/// <summary>
		/// On success, it either ends the dialog or first waits for the device to answer. On
		/// failure, it reports the error and still ends the dialog with the stored result.
		/// </summary>
		protected void Reestablish_COM()
		{
			string report = "";
			StringBuilder strBuilder = new StringBuilder();
			if (this.COM_Manager.Reconnect(ref report))
			{
				this._COM_Reopened = true;
				// The diagnostic computer has no device to wait for.
				if (this.Protocol_Message_Packet.Next_ID == ID_types_e.Diagnostic_Computer)
				{
					this.Finished_Callback();
				}
				else
				{
					strBuilder.Clear();
					strBuilder.AppendFormat("Waiting for Device {0}", Datatypes.ID_Name_Text(this.Protocol_Message_Packet.Next_ID));
					this.lblStatus.Text = strBuilder.ToString();
					// The continuous item repeats the protocol message, and its Finished event
					// leads to Finished_Callback.
					this.COM_Manager.TX_Scheduler.Schedule_Item(this.TX_WaitOnController);
				}
			}
			else
			{
				this._COM_Reopened = false;
				strBuilder.AppendFormat("Error reconnecting COM port \"{0}\"", this.COM_Manager.COM.Last_COM_Port_Used);
				MessageBox.Show(this, report, strBuilder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				this.Finished_Callback();
			}
		}

		/// <summary>
		/// Ends the dialog whatever the reason the wait stopped.
		/// </summary>
		protected void WaitOnController_CB_Invoke(ISI_Finished Tx_Scheduler_Item, Finished_Reason_Enum reason)
		{
			this.Finished_Callback();
		}

		protected void Finished_Callback()
		{
			// Drops the port reference, so this dialog no longer touches the caller's manager.
			this.COM_Manager = null;
			// Posted: it comes from the COM thread or from inside Shown, where Mono's modal loop misses it
			this.BeginInvoke(new MethodInvoker(delegate { this.DialogResult = this.Finished_result; }));
		}

		protected void WaitOnController_Rx(ISI_Finished SI, ISV_Message Rx_Message)
		{
			// Any received message counts as the device being back, so the repeating item is
			// marked for removal.
			this.TX_WaitOnController.Remove = true;
		}

		private void InitializeComponent()
		{
			this.lblStatus = new Label();
			this.btnProgress = new Button();
			this.pbLoad = new ProgressBar();
			this.tbxFilePath = new TextBox();
			this.Label2 = new Label();
			this.tbxCOMPort = new TextBox();
			this.Label1 = new Label();
			checked
			{
				this.SuspendLayout();
				this.lblStatus.AutoSize = true;
				this.lblStatus.Font = new Font("Courier New", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
				this.lblStatus.Location = new Point(117, 149);
				this.lblStatus.Name = "lblStatus";
				this.lblStatus.Size = new Size(152, 17);
				this.lblStatus.TabIndex = 17;
				this.lblStatus.Text = "                  ";
				this.btnProgress.Enabled = false;
				this.btnProgress.Location = new Point(245, 277);
				this.btnProgress.Margin = new Padding(3, 2, 3, 2);
				this.btnProgress.Name = "btnProgress";
				this.btnProgress.Size = new Size(148, 50);
				this.btnProgress.TabIndex = 16;
				this.btnProgress.Text = "&Cancel";
				this.btnProgress.UseVisualStyleBackColor = true;
				this.btnProgress.Click += new EventHandler(this.btnProgress_Click_1);
				this.pbLoad.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
				this.pbLoad.Location = new Point(69, 253);
				this.pbLoad.Margin = new Padding(3, 2, 3, 2);
				this.pbLoad.Name = "pbLoad";
				this.pbLoad.Size = new Size(500, 20);
				this.pbLoad.TabIndex = 15;
				this.tbxFilePath.Location = new Point(120, 71);
				this.tbxFilePath.Margin = new Padding(3, 2, 3, 2);
				this.tbxFilePath.Multiline = true;
				this.tbxFilePath.Name = "tbxFilePath";
				this.tbxFilePath.ReadOnly = true;
				this.tbxFilePath.Size = new Size(475, 46);
				this.tbxFilePath.TabIndex = 14;
				this.Label2.AutoSize = true;
				this.Label2.Location = new Point(49, 74);
				this.Label2.Name = "Label2";
				this.Label2.Size = new Size(65, 17);
				this.Label2.TabIndex = 13;
				this.Label2.Text = "Firmware";
				this.tbxCOMPort.Location = new Point(120, 25);
				this.tbxCOMPort.Margin = new Padding(3, 2, 3, 2);
				this.tbxCOMPort.Name = "tbxCOMPort";
				this.tbxCOMPort.ReadOnly = true;
				this.tbxCOMPort.Size = new Size(60, 22);
				this.tbxCOMPort.TabIndex = 12;
				this.Label1.AutoSize = true;
				this.Label1.Location = new Point(49, 25);
				this.Label1.Name = "Label1";
				this.Label1.Size = new Size(68, 17);
				this.Label1.TabIndex = 11;
				this.Label1.Text = "COM port";
				this.AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
				this.AutoScaleMode = AutoScaleMode.Font;
				this.ClientSize = new Size(645, 334);
				this.Controls.Add(this.lblStatus);
				this.Controls.Add(this.btnProgress);
				this.Controls.Add(this.pbLoad);
				this.Controls.Add(this.tbxFilePath);
				this.Controls.Add(this.Label2);
				this.Controls.Add(this.tbxCOMPort);
				this.Controls.Add(this.Label1);
				this.Name = "Firmware_Loader";
				this.Text = "Firmware_Loader";
				this.Shown += new EventHandler(this.Firmware_Loader_Shown);
				this.ResumeLayout(false);
				this.PerformLayout();
			}
		}

		/// <summary>
		/// Runs the whole start sequence. A cancel or error at any step goes to Finish with Cancel,
		/// which still reopens a closed port.
		/// </summary>
		private void Firmware_Loader_Shown(object sender, EventArgs e)
		{
			// Mono's ShowDialog keeps the last result, which would hold back the loader's events
			this.DialogResult = DialogResult.None;
			// The port is taken as open when the dialog starts.
			this._COM_Reopened = true;
			this.pbLoad.Value = this.pbLoad.Minimum;
			if (this.Command_Message_Packet.Next_ID != ID_types_e.Diagnostic_Computer)
			{
				this.Text = "Uploading firmware to device \"" + Datatypes.ID_Name_Text(this.Command_Message_Packet.Next_ID) + "\"";
			}
			else
			{
				this.Text = "Uploading firmware";
			}
			if (this.desktopx != -1)
			{
				if (this.desktopy != -1)
				{
					this.SetDesktopLocation(this.desktopx, this.desktopy);
				}
			}
			this.set_btnProgress(Button_State_Enum.Cancel);
			OpenFileDialog ofd = new OpenFileDialog();
			ofd.AddExtension = true;
			ofd.CheckFileExists = true;
			ofd.CheckPathExists = true;
			ofd.DefaultExt = "hex";
			ofd.Filter = "hex file (*.hex)|*.hex";
			ofd.FilterIndex = 0;
			ofd.InitialDirectory = this.theDirPath;
			ofd.Multiselect = false;
			ofd.Title = "Open Firmware file";
			if (ofd.ShowDialog() == DialogResult.Cancel)
			{
				this.Finish(DialogResult.Cancel);
			}
			else
			{
				string SelectFile = ofd.FileName;
				this.theFilename = SelectFile;
				this.theDirPath = Path.GetDirectoryName(SelectFile);
				this.tbxFilePath.Text = this.theFilename;
				// Recorded before any check can fail, so COM_Port_Name is set even on a cancelled
				// load.
				this.LastCOM_Port_Name = this.COM_Manager.COM.Last_COM_Port_Used;
				if (!bds30LoaderInitializeResult)
				{
					clsds30Loader.Initialize(this.theDirPath, 0, ref bds30LoaderInitializeResult);
					clsds30Loader.separateThread = true;
					if (!bds30LoaderInitializeResult)
					{
						MessageBox.Show(this, "ds30Loader library failed to load", "ds30Loader library", MessageBoxButtons.OK, MessageBoxIcon.Hand);
						this.Finish(DialogResult.Cancel);
						return;
					}
				}
				// A null name means no controller device is known, and no load is tried.
				string deviceName = Globals.Controller_Device_Name();
				if (deviceName == null)
				{
					MessageBox.Show(this, "ds30Loader library failed to load the device", "ds30Loader library device", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					this.Finish(DialogResult.Cancel);
				}
				else
				{
					clsds30Device device = clsds30DeviceDb.DeviceGet(deviceName);
					this.objDevice = device;
					this.objParserSettings.device = device;
					// All optional parser features are off, with bootloader placement and size
					// both set to 1.
					this.objParserSettings.addChecksum = false;
					this.objParserSettings.allowBlOverwrite = false;
					this.objParserSettings.dontWriteEmptyPages = false;
					this.objParserSettings.noGotoBl = false;
					this.objParserSettings.noGotoUserApp = false;
					this.objParserSettings.writeConfigs = false;
					this.objParserSettings.blPlacementP = 1;
					this.objParserSettings.blSizeP = 1;
					this.objHex.filename = ofd.FileName;
					// The result comes back through bParseResult, not a return value.
					this.objHex.ParseHexFile(this.objParserSettings, false, 0, ref this.bParseResult);
					if (!this.bParseResult)
					{
						MessageBox.Show(this, "Unable to parse the file \"" + ofd.FileName + "\"", "Unable to parse file", MessageBoxButtons.OK, MessageBoxIcon.Hand);
						this.Finish(DialogResult.Cancel);
					}
					else
					{
						this.tbxCOMPort.Text = this.COM_Manager.COM.Last_COM_Port_Used;
						string com_port_name = this.COM_Manager.COM.Last_COM_Port_Used;
						this.LastCOM_Port_Name = com_port_name;
						this.objds30Settings.portName = com_port_name;
						this.objds30Settings.baudRate = 38400;
						this.objds30Settings.writeFlash = true;
						object[] write_parameters = new object[]
						{
							this.objDevice,
							this.objHex,
							this.objds30Settings,
							0,
							true
						};
						this.Param_object = write_parameters;
						// The thread is only created here; it waits for the port to close.
						Thread workthread = new Thread(new ParameterizedThreadStart(this.WriteDevice_relaxed));
						this.workerthread = workthread;
						workthread.Name = "QuaveVik Firmware Loader";
						clsds30Events.ds30EventDelegate ds30Event = new clsds30Events.ds30EventDelegate(this.ds30LoaderEventHandler_Invoke);
						this.ds30Event_handler = ds30Event;
						// Subscribed before the reset, so early loader events reach the form;
						// Finish removes the handler.
						clsds30Events.ds30Event += ds30Event;
						if (this.Ignore_485 != null)
						{
							this.Ignore_485.Invoke();
						}
						if (this.Command_Message_Packet.Next_ID != ID_types_e.Diagnostic_Computer)
						{
							this.COM_Manager.TX_Scheduler.Schedule_Item(this.TX_ResetController);
						}
						else
						{
							// With no device to reset, the port is closed right away through the
							// same path.
							this.LoadFirmware_CB_Invoke(null, Finished_Reason_Enum.Completed);
						}
					}
				}
			}
		}

		private void btnProgress_Click_1(object sender, EventArgs e)
		{
			switch (this.btnProgress_state)
			{
			case Button_State_Enum.Ok:
				this.Finish(DialogResult.OK);
				break;
			case Button_State_Enum.Cancel:
				// Abort asks the loader to stop, and Join then blocks the UI thread until the
				// worker has returned.
				clsds30Loader.Abort();
				this.workerthread.Join();
				this.Finish(DialogResult.Cancel);
				break;
			}
		}

		/// <summary>
		/// On disposing, the designer container is released. The finally block makes sure base
		/// disposal still runs if that release throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					this.DisposeComponents();
				}
				finally
				{
					base.Dispose(true);
				}
			}
			else
			{
				base.Dispose(false);
			}
		}
	}
}
