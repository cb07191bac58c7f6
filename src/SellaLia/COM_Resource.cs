/*
 * Drives the PC end of a turn-taking serial link. It owns a port handle and two unmanaged blocks,
 * one for on-time statistics and one for timeouts. OpenComPort opens and prepares the port.
 * Transmit writes a message frame, gives up our turn and tracks the expected answer. Receive reads
 * bytes into the packet builder and routes each finished frame. Routing sets whose turn it is,
 * checks the tracked answer, counts on-time answers and marks new senders in a 14-slot device
 * table. Receive and Transmit errors fill Last_COM_Error and COM_Close_Reason and keep only the
 * first Break_Reason; Dispose closes the port and frees the blocks.
 */
using System;
using System.Threading;
using ds30Loader;

namespace SellaLia {
	public class COM_Resource : IDisposable {
		protected Packet_Builder_Class packet_builder;
		/// <summary>
		/// Allocated with Globals.@new in the constructor and freed in
		/// Cleaning_Up_Unmanaged_Resources; it counts, per destination, whether the answer to our
		/// last transmit came.
		/// </summary>
		protected unsafe RX_Stat_Class* PC_Rx_OnTime_Stat;
		/// <summary>
		/// Signalled means the PC may transmit. Transmit resets it, and Message_Router sets it when
		/// a frame names us as Next_ID.
		/// </summary>
		protected ManualResetEvent Our_Turn;
		/// <summary>
		/// Indexed by the byte value of an ID_types_e.
		/// </summary>
		protected bool[] theDevice_Found;
		protected unsafe void* hCOMPort;
		/// <summary>
		/// Set by Transmit and cleared by the first routed frame after it, so each transmit is
		/// counted as on time or missed at most once.
		/// </summary>
		protected bool recent_tx;
		public Break_Reason_Enum Break_Reason;
		public string Last_COM_Port_Used;
		public string Last_COM_Error;
		public COM_Close_Reason_Enum COM_Close_Reason;
		/// <summary>
		/// One block reused by every SetTimeouts call.
		/// </summary>
		public unsafe _COMMTIMEOUTS* default_timeouts;
		public ITX_Scheduler_Item Scheduled_Item;
		public TX_Tracking_Struct TX_Msg_Track;
		public TX_Sched_Item_NM_Relinquish_Class TXSI_Network_Mode;
		public Device_Found_Delegate Default_Device_Found_Handler;
		public Device_Found_Delegate Device_Found_Handler;

		public event Tx_Event_Delegate Tx_Event = null;
		public event Rx_Event_Delegate Rx_Event = null;
		public event Rx_Error_Event_Delegate Rx_Error_Event = null;
		public event RX_Decode_Error_Event_Delegate Rx_Decode_Error_Event = null;
		public event Rx_Expected_Event_Delegate Expected_Rx_Event = null;
		public event Rx_Expected_Event_Timeout_Delegate Expected_Rx_Timeout_Event = null;
		public event Accepted_Bytes_Delegate PC_Accepted_Bytes_Event = null;
		public event Rx_OnTime_Delegate PC_RX_OnTime_Event = null;
		public event Device_Found_Delegate Device_Found_Changed = null;

		// read timeout while no answer is awaited, and write timeout, in ms
		protected const int Idle_Read_Timeout = 10, Write_Timeout = 100;

		public unsafe COM_Resource() {
			// Starts signalled, so the PC may send before any frame arrives.
			Our_Turn = new ManualResetEvent(true);
			theDevice_Found = new bool[14];
			packet_builder = new Packet_Builder_Class();
			PC_Rx_OnTime_Stat = (RX_Stat_Class*)Globals.@new((uint)sizeof(RX_Stat_Class));
			default_timeouts = (_COMMTIMEOUTS*)Globals.@new((uint)sizeof(_COMMTIMEOUTS));
			TX_Msg_Track = new TX_Tracking_Struct();
			TXSI_Network_Mode = new TX_Sched_Item_NM_Relinquish_Class();
			Default_Device_Found_Handler = Default_Device_Found_Handler_CB;
			// Can be replaced; the default writes through the indexer, which raises
			// Device_Found_Changed.
			Device_Found_Handler = Default_Device_Found_Handler;
		}

		protected void raise_Tx_Event(ISV_Message value0) {
			// The delegate is copied before the null check, so an unsubscribe between the check
			// and the call cannot leave a null delegate.
			Tx_Event_Delegate temp = Tx_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_Rx_Event(ISV_Message value0, bool value1) {
			Rx_Event_Delegate temp = Rx_Event;
			if (temp != null)
				temp(value0, value1);
		}
		protected void raise_Rx_Error_Event(string value0) {
			Rx_Error_Event_Delegate temp = Rx_Error_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_Rx_Decode_Error_Event(SV_Unconverted_Message value0) {
			RX_Decode_Error_Event_Delegate temp = Rx_Decode_Error_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_Expected_Rx_Event(ISV_Message value0) {
			Rx_Expected_Event_Delegate temp = Expected_Rx_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_Expected_Rx_Timeout_Event(ISV_Message value0) {
			Rx_Expected_Event_Timeout_Delegate temp = Expected_Rx_Timeout_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_PC_Accepted_Bytes_Event(double value0) {
			Accepted_Bytes_Delegate temp = PC_Accepted_Bytes_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_PC_RX_OnTime_Event(double[] value0) {
			Rx_OnTime_Delegate temp = PC_RX_OnTime_Event;
			if (temp != null)
				temp(value0);
		}
		protected void raise_Device_Found_Changed(ID_types_e value0, bool value1) {
			Device_Found_Delegate temp = Device_Found_Changed;
			if (temp != null)
				temp(value0, value1);
		}

		public bool Is_Our_Turn {
			// WaitOne(0) only polls the event and never blocks.
			get { return Our_Turn.WaitOne(0); }
			set {
				if (value)
					Our_Turn.Set();
				else
					Our_Turn.Reset();
			}
		}
		[System.Runtime.CompilerServices.IndexerName("Device_Found")]
		public bool this[ID_types_e index] {
			get {
				// No range check here: an index of 14 or more throws, while the setter silently
				// ignores it.
				return theDevice_Found[(int)(byte)index];
			}
			set {
				if ((byte)index < 14) {
					if (theDevice_Found[(int)(byte)index] != value) {
						// Handlers run before the slot is written, so a handler reading the
						// indexer still sees the old value.
						Device_Found_Delegate temp = Device_Found_Changed;
						if (temp != null)
							temp(index, value);
						theDevice_Found[(int)(byte)index] = value;
					}
				}
			}
		}
		public bool[] All_Devices_Found { get { return theDevice_Found; } }
		public bool IgnoreCRC
		{
			get
			{
				Packet_Builder_Class temp = packet_builder;
				if (temp == null)
					throw new ApplicationException("Error getting ignoreCRC");

				return temp.getIgnore_CRC();
			}
			set
			{
				Packet_Builder_Class temp = packet_builder;
				if (temp != null)
					temp.setIgnore_CRC(value);
				else
					throw new ApplicationException("Error setting ignoreCRC");
			}
		}
		public bool Network_Mode
		{
			get { return TXSI_Network_Mode.enabled; }
			set
			{
				TXSI_Network_Mode.enabled = value;
				// Switches the timeouts of every SV_Message kind at once, not just for this port.
				if (value)
					SV_Message.Set_All_NM_Timeouts();
				else
					SV_Message.Set_All_Default_Timeouts();
			}
		}
		/// <summary>
		/// Reads the accepted-bytes figure straight from the packet builder's statistics block.
		/// </summary>
		public unsafe double good_byte_percent { get { return *packet_builder.PC_Acc_Bytes_Stat; } }

		private unsafe void Cleaning_Up_Unmanaged_Resources()
		{
			// Closing the port also frees the noise block.
			CloseComPort();
			Globals.delete(PC_Rx_OnTime_Stat);
			PC_Rx_OnTime_Stat = null;
			Globals.delete(default_timeouts);
			default_timeouts = null;
		}
		public unsafe bool CloseComPort()
		{
			if ((void *)0u != hCOMPort) {
				Common.CloseHandle(hCOMPort);
				hCOMPort = (void *)0u;
			}
			// OpenComPort allocates a fresh noise block on every open, pairing with this release.
			Globals.delete(packet_builder.noise_obj);
			packet_builder.noise_obj = null;
			return true;
		}
		public unsafe bool ComPort_Opened() { return ((void *)0 != hCOMPort); }
		// Opens the port raw at 38400 8N1; on failure errormsg and Last_COM_Error tell why.
		public unsafe bool OpenComPort(string port, ref string errormsg) {
			// Any earlier handle and noise block are released before the new open.
			CloseComPort();
			Last_COM_Port_Used = port;
			Last_COM_Error = null;
			COM_Close_Reason = COM_Close_Reason_Enum.None;
			// nothing sent on a closed port is still awaited
			Is_Our_Turn = true;
			TX_Msg_Track.TX_Message = null;
			packet_builder.noise_obj = (Rx_Noise_Class*)Globals.@new((uint)sizeof(Rx_Noise_Class));
			packet_builder.ClearState();
			hCOMPort = Common.CreateFile(port);
			if ((void *)0 == hCOMPort)
				Last_COM_Error = "Error opening COM port " + port + "\nExtended Message: " + Get_Last_COM_Error();
			else if (!SetTimeouts(Idle_Read_Timeout, Write_Timeout) || !DiscardBuffers())
				CloseComPort();
			if (!ComPort_Opened())
				errormsg = Last_COM_Error;
			return ComPort_Opened();
		}
		// The receive path, one read per call of the RX scheduler: waits at most the time the awaited
		// answer has left (else the idle read timeout) for the bytes the packet builder asks for,
		// then reports noise and routes a finished frame.
		public unsafe void Receive() {
			// While a sent message awaits its answer, the read timeout comes from that message's
			// timeouts; otherwise it is 10 ms.
			int timeout = tracking_packet() ? get_read_timeout(TX_Msg_Track.timeouts) : Idle_Read_Timeout;
			uint count = 0;
			// Timeouts are set before every read. Total read time is the constant plus 1 ms per
			// requested byte, so an idle read of 5 bytes waits up to 15 ms.
			if (!SetTimeouts(timeout, Write_Timeout))
				return;
			// ReadFile returns zero only on failure; a timeout returns fewer bytes, possibly none,
			// and that count still goes to BuildPacket.
			if (0 == Common.ReadFile(hCOMPort, packet_builder.getBuffer(), packet_builder.getBytes_requested(), &count)) {
				Last_COM_Error = "Error reading COM port " + Last_COM_Port_Used + "\nExtended Message: " + Get_Last_COM_Error();
				COM_Close_Reason = COM_Close_Reason_Enum.Read_Error;
				Set_Break_Reason(Break_Reason_Enum.Shutdown);
				return;
			}
			BuildPacket_Enum result = packet_builder.BuildPacket((byte)count);
			Rx_Noise_Class* noise = packet_builder.noise_obj;
			if (noise->count > 0) {
				// Noise bytes go out as a string through Rx_Error_Event. The count is then zeroed
				// so the same bytes are not reported again.
				Send_Bad_COM_bytes((byte*)noise, (byte)noise->count);
				noise->count = 0;
			}
			// An unfinished frame leaves the builder state in place for the next call.
			if (result == BuildPacket_Enum.Building)
				return;
			SV_Packet_Class* packet = packet_builder.New_Packet();
			ISV_Message message = SV_Message.allocate_SV_Message(SV_Message.Get_PM_Type(packet), packet);
			// The message takes the CRC buffer before ClearState resets the builder.
			message.setAsReceived((byte*)packet_builder.get_CRC_buffer());
			packet_builder.ClearState();
			// Only a Done result is routed; any other finished result goes out as a decode error.
			if (result == BuildPacket_Enum.Done)
				Message_Router(message);
			else
				Raise_Rx_Decode_Error_Event((SV_Unconverted_Message)message);
		}
		// Sends a scheduled item's message as from us and tracks its answer; false when the write fails.
		public unsafe bool Transmit(ISV_Message message) {
			// Every transmitted message is stamped as sent by us and tied to the single tracking
			// record.
			message.Sender_ID = ID_types_e.Diagnostic_Computer;
			message.Tracking = TX_Msg_Track;
			message.setAsTransmitted();
			byte* frame = (byte*)message.Packet->data;
			uint count = 0;
			// The byte count is frame[1] plus 2, so frame[1] = 6 writes 8 bytes.
			if (0 == Common.WriteFile(hCOMPort, frame, frame[1] + 2u, &count)) {
				Last_COM_Error = "Error writing COM port " + Last_COM_Port_Used + "\nExtended Message: " + Get_Last_COM_Error();
				COM_Close_Reason = COM_Close_Reason_Enum.Write_Error;
				Set_Break_Reason(Break_Reason_Enum.Shutdown);
				return false;
			}
			raise_Tx_Event(message);
			recent_tx = true;
			// We give up our turn and wait until a frame names us as Next_ID.
			Is_Our_Turn = false;
			// A successful write can still return false when Add_Tracking refuses the message.
			return TX_Msg_Track.Add_Tracking(message);
		}
		// The accepted bytes and on-time answers, for the statistics events the RX scheduler raises now and then.
		public unsafe void Raise_Statistics_Events() {
			// Throws ApplicationException if the on-time statistics cannot be updated.
			PC_Rx_OnTime_update();
			packet_builder.PC_Acc_Bytes_Stat->update_Running_Stats();
			raise_PC_Accepted_Bytes_Event(good_byte_percent);
			raise_PC_RX_OnTime_Event(PC_Rx_OnTime_Stat->Device_Percentages());
		}
		public void Raise_Rx_Event(ISV_Message Rx_Message, bool Addressed_To_Us) {
			if (Scheduled_Item != null) {
				// The scheduled item only hears frames while its action is Run or Rerun.
				if (Scheduled_Item.Action == Item_action_enum.Run || Scheduled_Item.Action == Item_action_enum.Rerun) {
					Scheduled_Item.Rx_Event(Rx_Message, Addressed_To_Us);
				}
			}
			{
				TX_Sched_Item_NM_Relinquish_Class temp = TXSI_Network_Mode;
				if (temp.enabled) {
					temp.Rx_Event(Rx_Message, Addressed_To_Us);
				}
			}
			Rx_Event_Delegate temp2 = Rx_Event;
			if (temp2 != null)
				temp2(Rx_Message, Addressed_To_Us);
		}
		public void Raise_Rx_Decode_Error_Event(SV_Unconverted_Message Unconverted_Packet) {
			RX_Decode_Error_Event_Delegate temp = Rx_Decode_Error_Event;
			if (temp != null)
				temp(Unconverted_Packet);
		}
		public bool Check_Expected_Rx_Event(ISV_Message Rx_Message) {
			// Message_Router calls this only while a message is tracked. A match clears the
			// tracked message, so later frames cannot match again and Receive returns to the idle
			// timeout.
			if (TX_Msg_Track.TX_Message.Response_Filter(Rx_Message)) {
				Raise_Expected_Rx_Event(Rx_Message);
				TX_Msg_Track.TX_Message = null;
				return true;
			}
			return false;
		}
		public void Raise_Expected_Rx_Event(ISV_Message LastSentMessage) {
			ITX_Scheduler_Item temp = Scheduled_Item;
			if (temp != null)
			{
				// The scheduled item is told only if its own message is the tracked one, compared
				// by reference.
				if ((object)temp.TX_message == (object)TX_Msg_Track.TX_Message)
				{
					if (Scheduled_Item.Action == Item_action_enum.Run ||	Scheduled_Item.Action == Item_action_enum.Rerun)
					{
						Scheduled_Item.Rx_Expected_Event(LastSentMessage);
					}
				}
			}
			{
				TX_Sched_Item_NM_Relinquish_Class temp2 = TXSI_Network_Mode;
				if (temp2.enabled && (object)temp2.TX_message == (object)TX_Msg_Track.TX_Message) {
					// The network-mode item reacts only in Run, not in Rerun.
					if (TXSI_Network_Mode.Action == Item_action_enum.Run)
					{
						TXSI_Network_Mode.Rx_Expected_Event(LastSentMessage);
					}
				}
			}
			Rx_Expected_Event_Delegate temp3 = Expected_Rx_Event;
			if (temp3 != null)
				temp3(LastSentMessage);
		}
		public void Raise_Expected_Rx_Timeout_Event(ISV_Message LastSentMessage) {
			ITX_Scheduler_Item temp = Scheduled_Item;
			if (temp != null)
			{
				// Unlike the expected-answer path, no check is made that the scheduled item's
				// message is the tracked one.
				if (temp.Action == Item_action_enum.Run || Scheduled_Item.Action == Item_action_enum.Rerun)
				{
					Scheduled_Item.Rx_Expected_Event_Timeout(LastSentMessage);
				}
			}
			Rx_Expected_Event_Timeout_Delegate temp2 = Expected_Rx_Timeout_Event;
			if (temp2 != null)
				temp2(LastSentMessage);
		}
		public unsafe bool DiscardBuffers()
		{
			// Clears both buffers and aborts pending reads and writes.
			if (0 == Common.PurgeComm(hCOMPort, PURGE_FLAGS.PURGE_TXCLEAR | PURGE_FLAGS.PURGE_TXABORT | PURGE_FLAGS.PURGE_RXCLEAR | PURGE_FLAGS.PURGE_RXABORT))
			{
				Last_COM_Error = "Discarding the i/o buffers for COM port " + Last_COM_Port_Used + "Failed";
				COM_Close_Reason = COM_Close_Reason_Enum.Set_Parameters;
				// An earlier break reason is kept.
				if (Break_Reason == Break_Reason_Enum.Not_Breaking)
				{
					Break_Reason = Break_Reason_Enum.Shutdown;
				}
				return false;
			}
			return true;
		}
		public unsafe bool SetTimeouts(int rx_timeout, int tx_timeout) {
			default_timeouts->ReadIntervalTimeout = 1u;
			default_timeouts->ReadTotalTimeoutConstant = (uint)rx_timeout;
			default_timeouts->ReadTotalTimeoutMultiplier = 1u;
			default_timeouts->WriteTotalTimeoutConstant = (uint)tx_timeout;
			default_timeouts->WriteTotalTimeoutMultiplier = 1u;
			if (Common.SetCommTimeouts(hCOMPort, default_timeouts) == 0)
			{
				// The text comes from the Win32 error code of the failed SetCommTimeouts call.
				string str = new System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error()).Message;
				Last_COM_Error = "Error in COM_Resource::SetTimeouts() COM port " + Last_COM_Port_Used + "\nExtended Message: " + str;
				COM_Close_Reason = COM_Close_Reason_Enum.Set_Parameters;
				if (Break_Reason == Break_Reason_Enum.Not_Breaking) {
					Break_Reason = Break_Reason_Enum.Shutdown;
				}
				return false;
			}
			return true;
		}
		public string Get_Last_COM_Error() {
			// Reads the most recent Win32 error code, so it must follow the failing call directly.
			int error_code = System.Runtime.InteropServices.Marshal.GetLastWin32Error();
			return Common.FormatMessage(error_code);
		}
		public void Clear_Devices_Found()
		{
			// Visits all 14 slots; each slot that is set raises the change event with false, then
			// is cleared.
			int index = theDevice_Found.GetLowerBound(0);
			if (index <= theDevice_Found.GetUpperBound(0)) {
				do {
					if (theDevice_Found[index]) {
						Device_Found_Delegate temp = Device_Found_Changed;
						if (temp != null)
							temp((ID_types_e)(byte)index, false);
						theDevice_Found[index] = false;
					}
					++index;
				} while (index <= theDevice_Found.GetUpperBound(0));
			}
		}
		public void Set_Break_Reason(Break_Reason_Enum reason) {
			// Only the first reason is kept until Break_Reason is set back to Not_Breaking.
			if (Break_Reason == Break_Reason_Enum.Not_Breaking) {
				Break_Reason = reason;
			}
		}
		public uint Device_Found_Count() {
			uint count = 0u;
			bool[] found_array = theDevice_Found;
			int index = 0;
			int length = found_array.Length;
			while (index < length) {
				if (found_array[index]) {
					count += 1u;
				}
				index++;
			}
			return count;
		}
		private void Default_Device_Found_Handler_CB(ID_types_e index, bool found)
		{
			this[index] = found;
		}
		private bool tracking_packet() {
			TX_Tracking_Struct temp1 = TX_Msg_Track;
			if (temp1 != null) {
				if (temp1.TX_Message != null) {
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Only the first frame after a transmit counts. If we sent to device X and that frame
		/// matched our message, X gets an accepted count; otherwise X gets a missed count.
		/// </summary>
		unsafe private void PC_Rx_OnTime_count(ID_types_e destination, bool accepted) {
			if (recent_tx) {
				recent_tx = false;
				if (accepted) {
					if (!PC_Rx_OnTime_Stat->add_accepted((sbyte)(byte)destination, 1)) {
						throw new ApplicationException("RX_Stat_Class: failed updating performance counters (1).");
					}
				} else if (!PC_Rx_OnTime_Stat->add_missed((sbyte)(byte)destination, 1)) {
					throw new ApplicationException("RX_Stat_Class: failed updating performance counters (1).");
				}
			}
		}
		unsafe private void PC_Rx_OnTime_update() {
			if (!PC_Rx_OnTime_Stat->update_Running_Stats()) {
				throw new ApplicationException("RX_Stat_Class: failed updating performance counters (1).");
			}
		}
		private void Message_Router(ISV_Message New_RX_Message) {
			// Every routed frame decides the turn from its Next_ID, and the Rx event gets that
			// same result as its addressed-to-us flag.
			Is_Our_Turn = New_RX_Message.Next_ID == ID_types_e.Diagnostic_Computer;
			Raise_Rx_Event(New_RX_Message, Our_Turn.WaitOne(0));

			if (tracking_packet())
			{
				// The destination is read before Check_Expected_Rx_Event can clear the tracked
				// message.
				ID_types_e destination = TX_Msg_Track.TX_Message.Next_ID;
				bool accepted = Check_Expected_Rx_Event(New_RX_Message);
				PC_Rx_OnTime_count(destination, accepted);
			}
			// Cleared even when nothing was tracked, so a stale transmit is not counted against a
			// later answer.
			recent_tx = false;

			int sender_index = (byte)New_RX_Message.Sender_ID;
			// Sender IDs of 14 or more are not recorded; the first frame from a new sender calls
			// the found handler.
			if (theDevice_Found.Length > sender_index) {
				if (!theDevice_Found[sender_index]) {
					Device_Found_Handler(New_RX_Message.Sender_ID, true);
				}
			}
		}
		unsafe private ushort get_read_timeout(Timeouts_uClass* timeouts_obj) {
			// If the timeouts cannot be read, shutdown is requested, but the read value is still
			// returned and used.
			if	(  
					!timeouts_obj->get_timeouts()
					&& Break_Reason == Break_Reason_Enum.Not_Breaking
				) {
				Break_Reason = Break_Reason_Enum.Shutdown;
			}
			return timeouts_obj->get_read();
		}
		unsafe private void Send_Bad_COM_bytes(byte* byte_arr, byte length) {
			string bad_bytes = new string(Common.ring_extract(byte_arr, 4, length));
			Rx_Error_Event_Delegate clone = Rx_Error_Event;
			if (clone != null) {
				clone(bad_bytes);
			}
		}
		private void Cleaning_Up_Managed_Resources() {
			Cleaning_Up_Unmanaged_Resources();
		}
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose(bool disposing) {
			if (disposing)
			{
				Cleaning_Up_Managed_Resources();
			}
			else
			{
				Cleaning_Up_Unmanaged_Resources();
			}
		}
		public void Dispose()
		{
			Dispose(true);
			// Cleanup has already run, so finalization is not needed.
			GC.SuppressFinalize(this);
		}
	}
}
