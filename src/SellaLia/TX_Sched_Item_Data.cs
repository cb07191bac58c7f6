/*
 * Reads a run of NVM datums from one device (download), or writes them and checks what comes back
 * (upload). The run is split into requests, each covering datums with consecutive addresses and at
 * most 32 bytes. The first Run after Start sets up the indices and builds the first request. Each
 * expected answer is copied into the array, or compared with it for the upload, and then the next
 * request is built. Once the index passes End_i the item is Completed. The Finished_Reason setter
 * then runs Cleanup, which finalizes commits through Datum_Commit_Later, detaches the tracking and
 * marks the item for removal.
 */
using System;
using System.Text;

namespace SellaLia
{

    /// <summary>
    /// Downloads to the NVM_List values from the providing FF_Interface interface.
    /// </summary>
    public partial class TX_Sched_Item_Download_to_Datum_Array_Class : TX_Scheduler_Item_Class
    {

        //-------------------------------------------
        // Datum Array
        //-------------------------------------------

        public Datumx_Error_Enum Extended_Request_Error;
        /// <summary>
        /// Holds the text for a timeout, a disconnect or a failed read-back; setup_MP empties it at
        /// every start.
        /// </summary>
        public string extended_error_message;

        //The data array to download to
        public Datum_Convert_Interface[] Datum_Array;
        //First index to download to
        protected UInt16 Start_i;
        //Last index to download to
        protected UInt16 End_i;
        //First index of the current request
        protected UInt16 Start_request_i;
        //Last index of the current request
        protected UInt16 End_request_i;
        //Datums that should be committed after the download/upload is done
        protected Boolean[] Datum_Commit_Later;

        //Destination
        protected ID_types_e DevID;

        //SV_Message_Interface that requests the data download
        protected SV_Request_Data_Read_Message request_data_read_message_packet;


        //filter the given datum array
        protected Datum_Convert_Interface[] write_enable_datums(Datum_Convert_Interface[] _Datum_Array, Boolean[] writeEnabled)
        {
            // A null writeEnabled returns the caller's array unchanged, and a flag array of
            // another length gives null. Otherwise only the flagged entries are kept, so all later
            // indices refer to the filtered array. Example: four datums flagged
            // true,false,true,false give a two-entry array holding the first and third.
            if (writeEnabled != null)
            {
                // convert the index of writeenable to the view on datum_array
                if (_Datum_Array.GetLength(0) != writeEnabled.GetLength(0))
                    return null;
                int i;
                System.Collections.Generic.List<Datum_Convert_Interface> T1 = new System.Collections.Generic.List<Datum_Convert_Interface>();
                for(i = 0; i < _Datum_Array.GetLength(0); ++i)
                    if (writeEnabled[i])
                        T1.Add(_Datum_Array[i]);
                return T1.ToArray();
            }
            return _Datum_Array;
        }

        //-------------------------------------------
        //Retry Handling Cannot Retry
        //-------------------------------------------

        public override Finished_Reason_Enum Finished_Reason
        {
            // Only the base setter checks Ignore, so the message text and Cleanup below run on
            // every assignment, including Completed from Get_Next_Message. Reasons not listed
            // leave extended_error_message as it stands.
            set 
            { 
                base.Finished_Reason = value;
                StringBuilder message = new StringBuilder();
                switch (value)
                {

                    case Finished_Reason_Enum.Timeout:
                        message.AppendFormat("A timeout occurred.  Communications timeout is set to {0} ms", ((SV_Message)the_TX_message).Response_Timeout.ToString());
                        extended_error_message = message.ToString();
                        break;
                    case Finished_Reason_Enum.Done_Sending_Messages:
                    case Finished_Reason_Enum.Parent_Disconnected:
                        extended_error_message = "COM disconnected during transfer";
                        break;
                }
                Cleanup();
            }
        }

        public ID_types_e Device_ID
        {
            get { return DevID; }
        }



        //---------------------------------
        // constructors
        //---------------------------------

        public TX_Sched_Item_Download_to_Datum_Array_Class()
        {

        }
        public TX_Sched_Item_Download_to_Datum_Array_Class(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, bool[] writeEnabled)
        {
            set_array(_Device_ID, _Datum_Array, writeEnabled);
        }

        public TX_Sched_Item_Download_to_Datum_Array_Class(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array)
        {
            set_array(_Device_ID, _Datum_Array);
        }

        public TX_Sched_Item_Download_to_Datum_Array_Class(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, UInt16 _Start_i, UInt16 _End_i)
        {
            set_array(_Device_ID, _Datum_Array, _Start_i, _End_i);
        }

        /// <summary>
        /// Each set_array clears the cached request, so Get_Next_Message builds a fresh one for the
        /// new device. It also sizes Datum_Commit_Later to match Datum_Array. This form spans the
        /// whole, possibly filtered, array from its lower bound to its upper bound.
        /// </summary>
        public virtual void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, Boolean[] writeEnabled)
        {
            request_data_read_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = write_enable_datums(_Datum_Array, writeEnabled);
            Start_i = (UInt16)Datum_Array.GetLowerBound(0);
            End_i = (UInt16)Datum_Array.GetUpperBound(0);
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }

        /// <summary>
        /// Limits the transfer to indices _Start_i through _End_i inclusive, while the commit flags
        /// still cover the whole array.
        /// </summary>
        public virtual void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, UInt16 _Start_i, UInt16 _End_i)
        {
            request_data_read_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = _Datum_Array;
            Start_i = _Start_i;
            End_i = _End_i;
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }

        public virtual void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array)
        {
            request_data_read_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = _Datum_Array;
            Start_i = (UInt16)Datum_Array.GetLowerBound(0);
            End_i = (UInt16)Datum_Array.GetUpperBound(0);
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }

        //---------------------------------
        // run state handler
        //---------------------------------

        public override ISV_Message Run()
        {
            // Only the first Run after Start resets the indices and builds the first request.
            // Action is Start from construction and again after Is_Scheduled is cleared. base.Run
            // then moves Action away from Start, so later Runs hand out the current message as it
            // is.
            if (Action == Item_action_enum.Start)
            {
                setup_MP();
                Get_Next_Message();
            }

            return base.Run();
        }

        //---------------------------------
        // rx event handler
        //---------------------------------
        public override void Rx_Expected_Event(ISV_Message Rx_Message)
        {
            base.Rx_Expected_Event(Rx_Message);
            // Copies the answer into the datums from Start_request_i onward, passing
            // Datum_Commit_Later along, then builds the next request.
            NVM_List.Packet_To_Data_Array(Rx_Message, 0, Datum_Array, Start_request_i, Datum_Commit_Later);
            Get_Next_Message();
        }

        // The scheduler item's own handling of an answer, for the upload, which replaces the reading above.
        protected void Item_Rx_Expected_Event(ISV_Message Rx_Message)
        {
            // Runs only the scheduler base handling (retry reset, Rx event) and skips the array
            // copying done by the override above.
            base.Rx_Expected_Event(Rx_Message);
        }

        //---------------------------------
        // run state events
        //---------------------------------

        public virtual void Cleanup()
        {
            // Commit_finalize gets the whole Start_i..End_i range together with the flags gathered
            // during the transfer.
            NVM_List.Commit_finalize(Datum_Array, Datum_Commit_Later, Start_i, End_i);
            if (the_TX_message != null)
                if (((SV_Message)the_TX_message).the_tracking != null)
                    ((SV_Message)the_TX_message).the_tracking.TX_Message = null;
            // Also set here because the upload's read-back failure calls Cleanup directly without
            // assigning Finished_Reason.
            Remove = true;
        }



        //---------------------------------
        // NVM Specific Handlers
        //---------------------------------

        virtual protected void setup_MP()
        {
            // A missing or empty array stops the transfer with an exception before any request is
            // sent.
            if (Datum_Array == null || Datum_Array.GetLength(0) == 0)
                throw new ApplicationException("Download: Invalid array");
            UInt16 temp_UInt16 = Start_i;
            Start_request_i = temp_UInt16;
            End_request_i = temp_UInt16;
            Extended_Request_Error = Datumx_Error_Enum.None;
            extended_error_message = "";
        }

        /// <summary>Requests the datums after the last request (from Start_i at the start),
        /// or finishes when they have all been read.</summary>
        virtual protected void Get_Next_Message()
        {
            // While Action is still Start (the first Run), the request begins at Start_i; after
            // that it follows the previous request. Once the index passes End_i the transfer is
            // Completed, and the Finished_Reason setter runs Cleanup.
            UInt16 next_i = (Action == Item_action_enum.Start) ? Start_i : (UInt16)(End_request_i + 1);
            if (next_i > End_i)
            {
                Finished_Reason = Finished_Reason_Enum.Completed;
                return;
            }
            Start_request_i = next_i;
            // The read request is built once per set_array and then reused; only its address and
            // count change.
            if (request_data_read_message_packet == null)
                the_TX_message = request_data_read_message_packet = new SV_Request_Data_Read_Message(DevID, Protocol_Option_Bits_e.Immediate_Response);
            request_data_read_message_packet.Data_Type = Data_Type_Enum.NVM;
            request_data_read_message_packet.Address = Datum_Array[Start_request_i].Address;
            // Data_Count is the byte total returned by Set_End_request_i, which also moves
            // End_request_i to the last datum of the request.
            request_data_read_message_packet.Data_Count = Set_End_request_i(false);
        }

        /// <summary>Sets End_request_i to the last datum that follows Start_request_i in address
        /// within 32 bytes (when writing, up to the next read-only one); returns the byte count.</summary>
        protected byte Set_End_request_i(bool writing)
        {
            // Example: datums at addresses 10 (4 bytes), 14 (4 bytes) and 20 (2 bytes) give a
            // request of the first two with count 8, because 20 is not 18; the next request starts
            // at the third. The first datum is always included, even if it alone exceeds 32 bytes.
            byte count = Datum_Array[Start_request_i].Data_Size;
            End_request_i = Start_request_i;
            while (End_request_i < End_i)
            {
                Datum_Convert_Interface last = Datum_Array[End_request_i], next = Datum_Array[End_request_i + 1];
                // Stops at an address gap, when the next datum would take the total past 32 bytes,
                // or, when writing, at a read-only datum.
                if (next.Address != last.Address + last.Data_Size || count + next.Data_Size > 32 || (writing && next.Read_Only))
                    break;
                count += next.Data_Size;
                ++End_request_i;
            }
            return count;
        }



    }//end of TX_Sched_Item_Download_to_Datum_Array_Class


    //---------------------------------------
    //  Upload Class
    //---------------------------------------

    /// <summary>
    /// Uploads to the provided FF_Interface interface from the NVM_List values.
    /// </summary>
    public class TX_Sched_Item_Upload_Datum_Array_Class : TX_Sched_Item_Download_to_Datum_Array_Class
    {
        //---------------------------------
        // constructors
        //---------------------------------

        //SV_Message_Interface that specifies which requests data upload
        public SV_Request_Data_Write_Message request_data_write_message_packet;

        public TX_Sched_Item_Upload_Datum_Array_Class(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array)
            : base(_Device_ID, _Datum_Array)
        {
        }

        public TX_Sched_Item_Upload_Datum_Array_Class(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, bool[] writeEnabled)
            : base(_Device_ID, _Datum_Array, writeEnabled)
        {
        }


        /// <summary>
        /// Same as the base forms, but clears the cached write request instead.
        /// </summary>
        public override void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, bool[] writeEnabled)
        {
            request_data_write_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = write_enable_datums(_Datum_Array, writeEnabled);
            Start_i = (UInt16)Datum_Array.GetLowerBound(0);
            End_i = (UInt16)Datum_Array.GetUpperBound(0);
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }

        public override void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array, UInt16 _Start_i, UInt16 _End_i)
        {
            request_data_write_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = _Datum_Array;
            Start_i = _Start_i;
            End_i = _End_i;
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }

        public override void set_array(ID_types_e _Device_ID, Datum_Convert_Interface[] _Datum_Array)
        {
            request_data_write_message_packet = null;
            DevID = _Device_ID;
            Datum_Array = _Datum_Array;
            Start_i = (UInt16)Datum_Array.GetLowerBound(0);
            End_i = (UInt16)Datum_Array.GetUpperBound(0);
            Datum_Commit_Later = new Boolean[Datum_Array.Length];
        }



        //---------------------------------
        // rx event handler
        //---------------------------------
        public override void Rx_Expected_Event(ISV_Message Last_Received_Message)
        {
            // Skips the download's copying of the answer; here the answer is compared with the
            // values that were written.
            Item_Rx_Expected_Event(Last_Received_Message);
            if(NVM_List.Packet_Verify_Commit(Last_Received_Message, 0, Datum_Array, Start_request_i, Datum_Commit_Later))
                Get_Next_Message();
            else
            {
                // On a mismatch the transfer stops through Cleanup and the error fields are set
                // for the caller; Finished_Reason is left as it was.
                Extended_Request_Error = Datumx_Error_Enum.Wrong_Values_Received;
                extended_error_message = "Different values were read back from device during transfer";

                Cleanup();
            }


        }

        /// <summary>Writes the next values of the writable datums after the last request
        /// (from Start_i at the start), or finishes when they have all been written.</summary>
        protected override void Get_Next_Message()
        {
            // On the first call End_request_i is set just below Start_i, so the +1 in
            // Find_Upload_Start_i lands on Start_i. With Start_i 0, the UInt16 value wraps to
            // 65535 and the +1 cast wraps it back to 0.
            if (Action == Item_action_enum.Start)
                End_request_i = (UInt16)(Start_i - 1);
            if (!Find_Upload_Start_i())
            {
                Finished_Reason = Finished_Reason_Enum.Completed;
                return;
            }
            // Writing stops before the next read-only datum, so every datum in the request is
            // writable.
            Set_End_request_i(true);
            if (request_data_write_message_packet == null)
                the_TX_message = request_data_write_message_packet = new SV_Request_Data_Write_Message(DevID, Protocol_Option_Bits_e.Immediate_Response);
            // Fills the write request from Start_request_i through End_request_i with each datum's
            // Next_Value.
            NVM_List.Data_Array_To_Packet(Datum_Array, Start_request_i, End_request_i, ref request_data_write_message_packet, Datum_Value_Enum.Next_Value);
        }

        /// <summary>
        /// Moves Start_request_i to the first writable datum after the last request, and returns
        /// false when none is left up to End_i.
        /// </summary>
        virtual protected bool Find_Upload_Start_i()
        {
            UInt16 temp_i;
            temp_i = (UInt16)(End_request_i + 1);
            if (temp_i <= End_i)
            {
                do
                {
                    if (Datum_Array[temp_i].Read_Only == false)
                    {
                        Start_request_i = temp_i;
                        return true;
                    }
                    ++temp_i;
                } while (temp_i <= End_i);
            }
            return false;
        }



    }//end of TX_Sched_Item_Upload_Datum_Array_Class



}//end of namespace
