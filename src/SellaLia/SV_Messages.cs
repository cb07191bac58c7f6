/*
 * Message classes that wrap a shared packet frame and give typed access to the bytes of each
 * message kind. Each concrete class supplies its acronym, expected format and expected payload
 * length. Each also keeps its own class-wide response timeout in a static field, which
 * Response_Class_Timeout changes and the instance Response_Timeout reads. Payload fields are read
 * and written straight through pointers into the frame. Command payloads start at Frame+5, and
 * data messages put a descriptor at Frame+5..12 with data bytes from Frame+13. Overridden response
 * filters accept only the reply type that answers the request.
 */
using System;
using ds30Loader;
using System.Runtime.InteropServices;
using SellaLia;


namespace SellaLia
{
    /// <summary>
    /// A bare message with format Unconverted and expected length 0, for packets that need no typed
    /// payload.
    /// </summary>
    public class SV_Unconverted_Message : SV_Message, ISV_Message
    {
        /// <summary>
        /// One value for the whole class, not per instance: setting Response_Class_Timeout changes
        /// the timeout of every SV_Unconverted_Message, including ones already made.
        /// Default_Response_Timeout keeps returning the constant, so a caller can reset to it.
        /// </summary>
        static protected uint the_Response_Timeout = 0x1f4;

        public static uint Default_Response_Timeout { get { return 0x1f4; } }
        protected override string Message_Acronym { get { return "-----"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Unconverted; } }
        protected override Byte Expected_MLength { get { return 0; } }



        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        /// <summary>
        /// Reads the static field on every call, so an instance always reports the class value as
        /// it is at that moment.
        /// </summary>
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        /// <summary>
        /// The cast makes the call go to the SV_Message copy constructor.
        /// </summary>
        public SV_Unconverted_Message(SV_Unconverted_Message Template)
            : base((SV_Message)Template)
        {

        }

        unsafe public SV_Unconverted_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        /// <summary>
        /// Builds a new outgoing message for _Dest; the response filter passed to the base is null.
        /// </summary>
        public SV_Unconverted_Message (ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
        : base(_Dest, _Protocol_Option, null)
          
        {

        }
    }
    /// <summary>
    /// Typed view of the process packet, whose payload is read through
    /// SV_Process_Packet_Message_Struct at Frame+5.
    /// </summary>
    public class SV_Process_Packet_Message : SV_Message, ISV_Message
    {
        /// <summary>
        /// 0xa0 (160), shared by every process packet message; the setter below changes it for all
        /// instances.
        /// </summary>
        static protected uint the_Response_Timeout  = 0xa0;

        public static uint Default_Response_Timeout { get { return 0xa0; } }
        protected override string Message_Acronym { get { return "PP"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Process_Packet_Message; } }
        /// <summary>
        /// The payload length this type reports as expected for its format.
        /// </summary>
        protected override Byte Expected_MLength { get { return 36; } }

        


        public static uint Response_Class_Timeout 
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Process_Packet_Message(SV_Process_Packet_Message Template)
            : base((SV_Message) Template)
        {

        }

        unsafe public SV_Process_Packet_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }

        // The payload (layout in Native_Packet.cs); the status wrappers are kept and refreshed on each read.
        unsafe public SV_Process_Packet_Message_Struct* Process_Data
        { get { return (SV_Process_Packet_Message_Struct*)(Frame + 5); } }

        /// <summary>
        /// The four wrappers are made once per message and reused, so their getters allocate
        /// nothing. As a result, a wrapper obtained earlier changes its Value when the same
        /// property is read again.
        /// </summary>
        System_Status_Class the_Current_Mode = new System_Status_Class(0);
        Fault_Codes_Class the_Fault_Codes = new Fault_Codes_Class(0);
        Control_Flags_Class the_Control_Flags = new Control_Flags_Class(0);
        Current_Status_Class the_Current_Status = new Current_Status_Class(0);

        /// <summary>
        /// Each getter copies the current payload field into the cached wrapper before returning
        /// it, so the result reflects the frame at the time of the read.
        /// </summary>
        unsafe public System_Status_Class Current_Mode { get { the_Current_Mode.Value = Process_Data->System_Status; return the_Current_Mode; } }
        unsafe public Fault_Codes_Class Fault_Codes { get { the_Fault_Codes.Value = Process_Data->Fault_Codes; return the_Fault_Codes; } }
        unsafe public Control_Flags_Class Control_Flags { get { the_Control_Flags.Value = Process_Data->Control_Flags; return the_Control_Flags; } }
        unsafe public Current_Status_Class Current_Status { get { the_Current_Status.Value = Process_Data->Current_Status; return the_Current_Status; } }
        /// <summary>
        /// Unlike the four cached wrappers, these getters build a new object on each read, so an
        /// earlier result is not changed by later reads.
        /// </summary>
        unsafe public Speed_State_Class Speed_State { get { return new Speed_State_Class((speed_state_e)Process_Data->Speed_State); } }
        unsafe public Height_Preset_e Next_Height { get { return (Height_Preset_e)Process_Data->Next_Height; } }
        /// <summary>
        /// The raw field holds tenths: a stored value of 123 is returned as 12.3f.
        /// </summary>
        unsafe public float Lever_Angle { get { return Process_Data->Lever_Angle / 10f; } }
        /// <summary>
        /// The raw field is passed to Voltage_Class along with the two fixed arguments 16 and
        /// 65.536, and Voltage_Class does the conversion.
        /// </summary>
        unsafe public Voltage_Class Valve_Voltage { get { return new Voltage_Class(Process_Data->Valve_Voltage, 16, 65.536); } }

        /// <summary>
        /// Releases the four cached wrappers only when called with disposing true. Objects returned
        /// by Speed_State and Valve_Voltage are not held here, so they are not disposed here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                the_Current_Mode.Dispose();
                the_Fault_Codes.Dispose();
                the_Control_Flags.Dispose();
                the_Current_Status.Dispose();
            }
            // The base is disposed last, after the wrappers that read through its frame.
            base.Dispose(disposing);
        }
    }
    /// <summary>
    /// Vehicle data message with expected payload length 24; its CSV output adds two payload
    /// columns.
    /// </summary>
    public class SV_Vehicle_Data_Message : SV_Message, ISV_Message
    {

        static protected uint the_Response_Timeout = 0x1f4;
        public static uint Default_Response_Timeout { get { return 0x1f4; } }
        protected override string Message_Acronym { get { return "VD"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Vehicle_Data_Message; } }
        protected override Byte Expected_MLength { get { return 24; } }

        


        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Vehicle_Data_Message(SV_Vehicle_Data_Message Template)
            : base((SV_Message)Template)
        {

        }

        unsafe public SV_Vehicle_Data_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        /// <summary>
        /// full_line is not passed on: base.ToCSV always gets false, and the two payload columns
        /// are appended to its result.
        /// </summary>
        unsafe override public string ToCSV([MarshalAs(UnmanagedType.U1)] bool full_line)
        {
            SV_Process_Packet_Message_Struct* ptr = (SV_Process_Packet_Message_Struct*)(Frame + 5);
            string[] array = new string[2];
            // The first two payload bytes (Frame+5 and +6) are read as one ushort in native byte
            // order. The third byte (Frame+7) becomes the second column.
            array[0] = Convert.ToString(*(ushort*)ptr);
            array[1] = Convert.ToString(*((byte*)ptr + 2));
            return base.ToCSV(false) + Globals.Return_CSV_Line(array, (byte)array.Length);
        }
    }

    /// <summary>
    /// A view over a command packet's argument byte; it keeps only the pointer, so the packet must
    /// outlive it.
    /// </summary>
    public class SV_Command_Mode
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Mode(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }

        /// <summary>
        /// Reads and writes byte 8 of thePacket-&gt;data in place, so setting mode changes the
        /// packet shared with the owning message.
        /// </summary>
        unsafe public System_Status_e mode
        { get { return (System_Status_e)((byte*)this.thePacket->data)[8]; } set { ((byte*)this.thePacket->data)[8] = (byte)value; } }

        unsafe public string[] ToCSV()
        {
            // Produces a single column with the decimal value of the same byte 8 that mode uses.
            SV_Command_Mode_Struct* CMD_ptr = (SV_Command_Mode_Struct*)((byte*)this.thePacket->data + 8);
            var arg = new string[1];   
            arg[0] = Convert.ToString((int)((byte*)CMD_ptr)[0]);

            return arg;
        }
    }

    /// <summary>
    /// A view that reads the argument at data+8 as a 16-bit value.
    /// </summary>
    public class SV_Command_Com_Silence
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Com_Silence(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }

        unsafe public string[] ToCSV()
        {
            SV_Command_Com_Silence_Struct* CS_ptr = (SV_Command_Com_Silence_Struct*)((byte*)this.thePacket->data + 8);
            var arg = new string[1];
            // Reads two bytes at data+8 as a ushort in native byte order and returns one decimal
            // column.
            arg[0] = Convert.ToString(*(ushort*)CS_ptr);

            return arg;
        }

    }

    /// <summary>
    /// Another view over the same byte 8 as SV_Command_Mode, so writing move_type overwrites mode
    /// and the reverse.
    /// </summary>
    public class SV_Command_Move
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Move(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }

        unsafe public Move_Type_Enum move_type
        { get { return (Move_Type_Enum)((byte*)this.thePacket->data)[8]; } set { ((byte*)this.thePacket->data)[8] = (byte)value; } }
    }

    public partial class SV_Command_Message : SV_Message, ISV_Message
    {
        /// <summary>
        /// The shortest class timeout in this file, 10, shared by every command message.
        /// </summary>
        static protected uint the_Response_Timeout = 10;
        
        public static uint Default_Response_Timeout { get { return 10; } }
        protected override string Message_Acronym { get { return "CMD"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Command_Message; } }
        protected override Byte Expected_MLength { get { return 5; } }

        
        
        
        /// <summary>
        /// The three views are created by set_argument_views in each constructor, and all point at
        /// the same packet.
        /// </summary>
        public SV_Command_Mode command_mode;
        public SV_Command_Move command_move;
        public SV_Command_Com_Silence com_silence;




        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Command_Message(SV_Command_Message Template)
            : base((SV_Message)Template)
        {
            // If set_argument_views throws, success stays false and the finally block disposes the
            // half-built message before the exception leaves the constructor.
            bool success = false;
            try
            {
                this.set_argument_views();
                success = true;
            }
            finally
            {
                if (!success)
                    this.Dispose(true);
            }
        }

        unsafe public SV_Command_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
            bool success = false;
            try
            {
                set_argument_views();                
                success = true;
            }
            finally
            {
                if (!success)
                    this.Dispose(true);
            }
        }
        public SV_Command_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option, cmnd_type_e _Command)
            : base(_Dest, _Protocol_Option, null)
        {
            // The command type is written into the payload before the views are created, because
            // the views only read the packet afterwards.
            unsafe { ((SV_Command_Message_Struct*)(Frame + 5))->Command_Type = (byte)_Command; }
            set_argument_views();
        }

        // The views of the command's arguments over the packet.
        unsafe public void set_argument_views()
        {
            command_mode = new SV_Command_Mode(this.thePacket);
            command_move = new SV_Command_Move(this.thePacket);
            com_silence = new SV_Command_Com_Silence(this.thePacket);
        }

        // The devices that carry out the command: bit n for ID n.
        unsafe public void Set_Targets(ID_types_e[] Targets)
        {
            // Builds the mask from scratch, so each call replaces the previous targets; an empty
            // array stores 0. Duplicates set the same bit again. Targets 0 and 3 give 1|8 = 9. IDs
            // 16 to 31 set no bit after the ushort cast.
            ushort mask = 0;
            foreach (ID_types_e target in Targets)
                mask |= (ushort)(1 << (byte)target);
            ((SV_Command_Message_Struct*)(Frame + 5))->Targets = mask;
        }

        /// <summary>
        /// Output columns are an empty first field, Targets, Command_Type, and for a MODE command
        /// one extra column with the mode byte. A MODE command for targets 9 gives "", "9", type,
        /// mode after the base columns.
        /// </summary>
        unsafe override public string ToCSV([MarshalAs(UnmanagedType.U1)] bool full_line)
        {
            SV_Command_Message_Struct* cmdptr = (SV_Command_Message_Struct*)(Frame + 5);
            
            // Stays null for every command type except MODE, and the array sizing below depends on
            // that.
            string[] cmndarg = null;
            // Get the data fields
            if (cmdptr->Command_Type == (byte)cmnd_type_e.MODE)
            {
                cmndarg = command_mode.ToCSV();
            }

            var arg = new string[3];
            arg[0] = "";
            arg[1] = Convert.ToString(cmdptr->Targets);
            arg[2] = Convert.ToString(cmdptr->Command_Type);

            int arg_count;
            string[] args;
            int j;
            
            // Both branches use the three fixed columns; the array grows to 4 only when a mode
            // column is present.
            if (cmndarg != null)
            {
                arg_count = arg.Length;
                args = new string[cmndarg.Length + arg_count];
            }

            else
            {
                arg_count = arg.Length;
                args = new string[arg_count];
            }

            int i = 0;

            // The fixed columns are copied first, so i ends at 3 and the argument columns continue
            // from that index.
            if (0 < arg_count)
            {
                do
                {
                    args[i] = arg[i];
                    ++i;
                }
                while (i < arg.Length);
            }

            if (cmndarg != null)
            {
                j = 0;
                // j and i advance together until args is full, so only cndarg.Length entries are
                // appended.
                if (i < args.Length)
                {
                    do
                    {
                        args[i] = cmndarg[j];
                        ++j;
                        ++i;
                    }
                    while (i < args.Length);
                }
            }
            // The column count is cast to byte for Globals.Return_CSV_Line.
            return base.ToCSV(false) + Globals.Return_CSV_Line(args, (byte)args.Length);
        }
    }

    public partial class SV_Keep_Alive_Message : SV_Message, ISV_Message
    {
        protected override string Message_Acronym { get { return "Txmt"; } }

        protected override byte Expected_MLength { get { return 0; } }

        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Protocol_Message; } }

        public static uint Default_Response_Timeout { get { return 0xa0; } }

        /// <summary>
        /// Subclasses declare their own private static field with the same name. Changing
        /// SV_Keep_Alive_Message.Response_Class_Timeout therefore does not change their timeouts.
        /// </summary>
        static protected uint the_Response_Timeout = 0xa0;

        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }

        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        /// <summary>
        /// The only constructor here that passes a caller-supplied response filter to the base.
        /// </summary>
        unsafe public SV_Keep_Alive_Message(SV_Packet_Class* _ThePacket, Response_Filter_Delegate Resp_Filter)
            : base(_ThePacket, Resp_Filter)
        {
        }
        unsafe public SV_Keep_Alive_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        public SV_Keep_Alive_Message(SV_Keep_Alive_Message Template)
            : base((SV_Message)Template)
        {

        }
        public SV_Keep_Alive_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option, null)
        {
        }
        
    }
    /// <summary>
    /// Keeps the Keep_Alive format and length, and only changes the acronym and its own timeout.
    /// </summary>
    public class SV_NM_Relinquish_Message : SV_Keep_Alive_Message, ISV_Message
    {

        /// <summary>
        /// Hides the base class field, so this class keeps its own timeout, 0x1f4 (500).
        /// </summary>
        static private uint the_Response_Timeout = 0x1f4;
        public static uint Default_Response_Timeout { get { return 0x1f4; } }
        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        
        public SV_NM_Relinquish_Message(SV_NM_Relinquish_Message Template)
            : base((SV_Keep_Alive_Message)Template)
        {

        }

        unsafe public SV_NM_Relinquish_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket)
        {
        }
        public SV_NM_Relinquish_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option)
        {
        }

        protected override string Message_Acronym { get { return "NMRQ"; } }
    }

    /// <summary>
    /// Does not override Message_Acronym, so it reports "Txmt". It has no constructor that takes a
    /// packet pointer.
    /// </summary>
    public class SV_Empty_Protocol_Message : SV_Keep_Alive_Message, ISV_Message
    {

        static private uint the_Response_Timeout = 0x1f4;
        public static uint Default_Response_Timeout { get { return 0x1f4; } }
        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        public SV_Empty_Protocol_Message(SV_Empty_Protocol_Message Template)
            : base((SV_Keep_Alive_Message)Template)
        {

        }
        public SV_Empty_Protocol_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option)
        {
        }

        // the status poll: the answer is the valve's process packet
        public override bool Default_Response_Filter(ISV_Message Message_Packet)
        {
            // A reply must pass the base filter and also be a SV_Process_Packet_Message; && skips
            // the type test when the base filter rejects the reply.
            return base.Default_Response_Filter(Message_Packet) && Message_Packet is SV_Process_Packet_Message;
        }
    }

    public class SV_Ping_Message : SV_Keep_Alive_Message, ISV_Message
    {

        /// <summary>
        /// Ping has its own timeout of 50, separate from SV_Keep_Alive_Message's.
        /// </summary>
        static private uint the_Response_Timeout = 50;
        public static uint Default_Response_Timeout { get { return 50; } }
        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "Ping"; } }

        public SV_Ping_Message(SV_Ping_Message Template)
            : base((SV_Keep_Alive_Message)Template)
        {

        }

        unsafe public SV_Ping_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket)
        {
        }
        public SV_Ping_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option)
        {
        }
    }

    /// <summary>
    /// Shared layout for data messages: Data_Type at Frame[5], Spec_Data_ID at [6], Data_Count at
    /// [7], a 4-byte Address at [9..12] and the data bytes from Frame[13]. Byte 8 is not exposed
    /// here.
    /// </summary>
    public abstract class SV_Data_Message : SV_Message
    {

        public SV_Data_Message(SV_Data_Message Template)
            : base((SV_Message)Template)
        {

        }
   
        unsafe public SV_Data_Message(SV_Packet_Class* _ThePacket, Response_Filter_Delegate Resp_Filter)
            : base(_ThePacket, Resp_Filter)
        {
        }
        public SV_Data_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option, Response_Filter_Delegate Resp_Filter)
            : base(_Dest, _Protocol_Option, Resp_Filter)
        {
        }

        // The data descriptor (layout in Native_Packet.cs)
        unsafe public Data_Type_Enum Data_Type { get { return (Data_Type_Enum)Frame[5]; } set { Frame[5] = (byte)value; } }
        unsafe public Spec_Data_ID_e Spec_Data_ID { get { return (Spec_Data_ID_e)Frame[6]; } set { Frame[6] = (byte)value; } }
        unsafe public byte Data_Count { get { return Frame[7]; } set { Frame[7] = value; } }
        /// <summary>
        /// Reads and writes four bytes at Frame+9 as a uint in native byte order through an
        /// unaligned pointer.
        /// </summary>
        unsafe public uint Address { get { return *(uint*)(Frame + 9); } set { *(uint*)(Frame + 9) = value; } }

        // A value in the data bytes, message_offset bytes after their start.
        unsafe public T FromPacket<T>(byte message_offset) where T : unmanaged
        {
            // An offset is counted from the first data byte: FromPacket<ushort>(2) reads Frame[15]
            // and [16]. Callers must keep the offset plus the size of T inside the frame.
            return *(T*)(Frame + 13 + message_offset);
        }
        unsafe public void ToPacket<T>(T value, byte message_offset) where T : unmanaged
        {
            *(T*)(Frame + 13 + message_offset) = value;
        }

        // a data request is answered by a data response
        public override bool Default_Response_Filter(ISV_Message Message_Packet)
        {
            // Requests of this family accept only replies that pass the base filter and are
            // SV_Data_Response_Message, including its subclasses.
            return base.Default_Response_Filter(Message_Packet) && Message_Packet is SV_Data_Response_Message;
        }
        //---------------------------

        unsafe virtual public byte[] ArrFromPacket(byte message_offset, byte message_length)
        {

            // Returns a new array of message_length bytes copied from Frame+13+message_offset; a
            // length of 0 gives an empty array. The caller must keep the range inside the frame.
            byte[] our_values = new byte[message_length];

            System.Runtime.InteropServices.Marshal.Copy((IntPtr)(Frame + message_offset + 13), our_values, 0, message_length);

            return our_values;
        }

        //---------------------------
        override public Response_Filter_Delegate get_Default_Resp_Filter()
        { return new Response_Filter_Delegate(this.Default_Response_Filter); }

    }

    /// <summary>
    /// Read request, expected length 8, with a class timeout of 300 shared by all its instances.
    /// </summary>
    public class SV_Request_Data_Read_Message : SV_Data_Message, ISV_Message
    {
        private static UInt32 the_Response_Timeout = 300;

        public static UInt32 Default_Response_Timeout { get { return 300; } }
        public static UInt32 Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "RDR"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Request_Data_Read_Message; } }
        protected override Byte Expected_MLength { get { return 8; } }



        public SV_Request_Data_Read_Message(SV_Request_Data_Read_Message Template)
            : base((SV_Data_Message)Template)
        {

        }
        unsafe public SV_Request_Data_Read_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        public SV_Request_Data_Read_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option, null)
        {
        }




     }
    /// <summary>
    /// Write request, expected length 40, whose data goes in the bytes from Frame[13].
    /// </summary>
    public class SV_Request_Data_Write_Message : SV_Data_Message, ISV_Message
    {

        static private UInt32 the_Response_Timeout = 300;

        static public UInt32 Default_Response_Timeout { get { return 300; } }

        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "RDW"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Request_Data_Write_Message; } }
        /// <summary>
        /// Uses the same expected length as the data response.
        /// </summary>
        protected override Byte Expected_MLength { get { return 40; } }

        
        
        
        public SV_Request_Data_Write_Message(SV_Request_Data_Write_Message Template)
            : base((SV_Data_Message)Template)
        {

        }
        unsafe public SV_Request_Data_Write_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        public SV_Request_Data_Write_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option, null)
        {
        }




     }
    public partial class SV_Data_Response_Message : SV_Data_Message, ISV_Message
    {
        /// <summary>
        /// Data response whose class timeout is separate from the timeouts of its two subclasses
        /// below, since each declares its own field.
        /// </summary>
        static private uint the_Response_Timeout = 0xa0;

        public static UInt32 Default_Response_Timeout { get { return 0xa0; } }

        protected override string Message_Acronym { get { return "DR"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Data_Response_Message; } }
        protected override Byte Expected_MLength { get { return 40; } }

        


        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Data_Response_Message(SV_Data_Response_Message Template)
            : base((SV_Data_Message)Template)
        {

        }

        unsafe public SV_Data_Response_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        public SV_Data_Response_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option, null)
        {
        }

    }

    /// <summary>
    /// Inherits the Data_Response format and the data layout, and changes only the acronym and its
    /// own timeout.
    /// </summary>
    public class SV_DR_Input_Values_Message : SV_Data_Response_Message, ISV_Message
    {
        static private uint the_Response_Timeout = 0xa0;
        public static uint Default_Response_Timeout { get { return 0xa0; } }
        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "DRIV"; } }
        protected override byte Expected_MLength { get { return 40; } }

        public SV_DR_Input_Values_Message(SV_DR_Input_Values_Message Template)
            : base((SV_Data_Response_Message)Template)
        {

        }

        unsafe public SV_DR_Input_Values_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket)
        {
        }
        
    }
    /// <summary>
    /// Same format as its base, but the expected length is 36 instead of 40.
    /// </summary>
    public class SV_DR_Find_Center_Message : SV_Data_Response_Message, ISV_Message
    {

        static private uint the_Response_Timeout = 0xa0;
        public static uint Default_Response_Timeout { get { return 0xa0; } }
        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "DRFC"; } }
        protected override byte Expected_MLength { get { return 36; } }

        public SV_DR_Find_Center_Message(SV_DR_Find_Center_Message Template)
            : base((SV_Data_Response_Message)Template)
        {

        }

        unsafe public SV_DR_Find_Center_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket)
        {
        }
        public SV_DR_Find_Center_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
            : base(_Dest, _Protocol_Option)
        {
        }

        /// <summary>
        /// The first two data bytes (Frame[13..14]) as a ushort in native byte order.
        /// </summary>
        public ushort Angle_Center { get { return FromPacket<ushort>(0); } }
        /// <summary>
        /// The third data byte (Frame[15]); any nonzero value counts as found.
        /// </summary>
        public bool Center_Found { get { return FromPacket<byte>(2) != 0; } }
    }

    /// <summary>
    /// Motor test message with expected length 10. It can only be made by copying an existing
    /// SV_Control_Motor_Test_Message.
    /// </summary>
    public class SV_Control_Motor_Test_Message : SV_Message, ISV_Message
    {

        static private uint the_Response_Timeout = 0x1f4;
        public static uint Default_Response_Timeout { get { return 0x1f4; } }


        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        protected override string Message_Acronym { get { return "CMT"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Control_Motor_Test_Message; } }
        protected override Byte Expected_MLength { get { return 10; } }

        public SV_Control_Motor_Test_Message(SV_Control_Motor_Test_Message Template)
            : base((SV_Message)Template)
        {

        }
    
    }                    


}
