using System;
using ds30Loader;
using System.Runtime.InteropServices;
using SellaLia;


namespace SellaLia
{
    public class SV_Unconverted_Message : SV_Message, ISV_Message
    {
        static protected uint the_Response_Timeout = 0x1f4;

        public static uint Default_Response_Timeout { get { return 0x1f4; } }
        protected override string Message_Acronym { get { return "-----"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Unconverted; } }
        protected override Byte Expected_MLength { get { return 0; } }



        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Unconverted_Message(SV_Unconverted_Message Template)
            : base((SV_Message)Template)
        {

        }

        unsafe public SV_Unconverted_Message(SV_Packet_Class* _ThePacket)
            : base(_ThePacket, null)
        {
        }
        public SV_Unconverted_Message (ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option)
        : base(_Dest, _Protocol_Option, null)
          
        {

        }
    }
    public class SV_Process_Packet_Message : SV_Message, ISV_Message
    {
        static protected uint the_Response_Timeout  = 0xa0;

        public static uint Default_Response_Timeout { get { return 0xa0; } }
        protected override string Message_Acronym { get { return "PP"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Process_Packet_Message; } }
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
    }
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
        unsafe override public string ToCSV([MarshalAs(UnmanagedType.U1)] bool full_line)
        {
            SV_Process_Packet_Message_Struct* ptr = (SV_Process_Packet_Message_Struct*)((SV_Process_Packet_Message_Struct*)(*(int*)this.Packet + 5));
            string[] array = new string[2];
            array[0] = Convert.ToString(*(ushort*)ptr);
            array[1] = Convert.ToString(*((byte*)ptr + 2));
            return base.ToCSV(false) + Module1.Return_CSV_Line(array, (byte)array.Length);
        }
    }

    public class SV_Command_Mode
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Mode(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }

        unsafe public string[] ToCSV()
        {
            SV_Command_Mode_Struct* CMD_ptr = (SV_Command_Mode_Struct*)((SV_Command_Mode_Struct*)(*(int*)this.thePacket + 8));
            var arg = new string[1];   
            arg[0] = Convert.ToString((int)((byte*)CMD_ptr)[0]);

            return arg;
        }
    }

    public class SV_Command_Com_Silence
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Com_Silence(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }

        unsafe public string[] ToCSV()
        {
            SV_Command_Com_Silence_Struct* CS_ptr = (SV_Command_Com_Silence_Struct*)((SV_Command_Com_Silence_Struct*)(*(int*)this.thePacket+8));
            var arg = new string[1];
            arg[0] = Convert.ToString(*(ushort*)CS_ptr);

            return arg;
        }

    }

    public class SV_Command_Move
    {
        unsafe public SV_Packet_Class* thePacket;

        public unsafe SV_Command_Move(SV_Packet_Class* Packet)
        {
            thePacket = Packet;
        }
    }

    public partial class SV_Command_Message : SV_Message, ISV_Message
    {
        static protected uint the_Response_Timeout = 10;
        
        public static uint Default_Response_Timeout { get { return 10; } }
        protected override string Message_Acronym { get { return "CMD"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Command_Message; } }
        protected override Byte Expected_MLength { get { return 5; } }

        
        
        
        public SV_Command_Mode command_mode;
        public SV_Command_Move command_move;
        public SV_Command_Com_Silence com_silence;




        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }
        public SV_Command_Message(SV_Command_Message Template)
            : base((SV_Message)Template)
        {
            bool success = false;
            try
            {
                this.set_command_type();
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
                set_command_type();                
                success = true;
            }
            finally
            {
                if (!success)
                    this.Dispose(true);
            }
        }
        unsafe override public string ToCSV([MarshalAs(UnmanagedType.U1)] bool full_line)
        {
            SV_Command_Message_Struct* cmdptr = (SV_Command_Message_Struct*)((SV_Command_Message_Struct*)(*(int*)this.Packet + 5));
            
            // Get the data fields
            if (*((byte*)cmdptr + 2) == 0)
            {
                command_mode.ToCSV();
            }

            string[] cmndarg = null;

            var arg = new string[3];
            arg[0] = "";
            arg[1] = Convert.ToString(*(ushort*)cmdptr);
            arg[2] = Convert.ToString(*((byte*)cmdptr + 2));

            int length1;
            string[] args;
            int num2;
            
            if (cmndarg != null)
            {
                length1 = arg.Length;
                args = new string[cmndarg.Length + length1];
            }

            else
            {
                length1 = arg.Length;
                args = new string[length1];
            }

            int num = 0;

            if (0 < length1)
            {
                do
                {
                    args[num] = arg[num];
                    ++num;
                }
                while (num < arg.Length);
            }

            if (cmndarg != null)
            {
                num2 = 0;
                if (num < args.Length)
                {
                    do
                    {
                        args[num] = cmndarg[num2];
                        ++num2;
                        ++num;
                    }
                    while (num < args.Length);
                }
            }
            return base.ToCSV(false) + Module1.Return_CSV_Line(args, (byte)args.Length);
        }
    }

    public partial class SV_Keep_Alive_Message : SV_Message, ISV_Message
    {
        protected override string Message_Acronym { get { return "Txmt"; } }

        protected override byte Expected_MLength { get { return 0; } }

        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Protocol_Message; } }

        public static uint Default_Response_Timeout { get { return 0xa0; } }

        static protected uint the_Response_Timeout = 0xa0;

        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }

        public override uint Response_Timeout { get { return the_Response_Timeout; } }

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
        
    }
    public class SV_NM_Relinquish_Message : SV_Keep_Alive_Message, ISV_Message
    {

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
    }

    public class SV_Ping_Message : SV_Keep_Alive_Message, ISV_Message
    {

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
    }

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
        //---------------------------

        unsafe virtual public byte[] ArrFromPacket(byte message_offset, byte message_length)
        {

            byte[] our_values = new byte[message_length];

            System.Runtime.InteropServices.Marshal.Copy((IntPtr)(*(int*)this.Packet + message_offset + 13), our_values, 0, message_length);

            return our_values;
        }

        //---------------------------
        override public Response_Filter_Delegate get_Default_Resp_Filter()
        { return new Response_Filter_Delegate(this.Default_Response_Filter); }

    }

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




     }
    public class SV_Request_Data_Write_Message : SV_Data_Message, ISV_Message
    {

        static private UInt32 the_Response_Timeout = 300;

        static public UInt32 Default_Response_Timeout { get { return 300; } }

        public static uint Response_Class_Timeout
        { get { return the_Response_Timeout; } set { the_Response_Timeout = value; } }
        public override uint Response_Timeout { get { return the_Response_Timeout; } }

        protected override string Message_Acronym { get { return "RDW"; } }
        protected override Format_ID_e Expected_Format { get { return Format_ID_e.Request_Data_Write_Message; } }
        protected override Byte Expected_MLength { get { return 40; } }

        
        
        
        public SV_Request_Data_Write_Message(SV_Request_Data_Write_Message Template)
            : base((SV_Data_Message)Template)
        {

        }




     }
    public partial class SV_Data_Response_Message : SV_Data_Message, ISV_Message
    {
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

    }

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
    }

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
