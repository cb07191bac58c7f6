// One valve of the stand-in network (device stand-in, see Program.cs): its ID, its 256-byte NVM image
// of format 2 and its state, kept in memory, and its answer to each frame addressed to it.
using System;
using System.Collections.Generic;
using SellaLia;

namespace ValveNetwork
{
    public unsafe class Simulated_Valve_Class
    {
        public readonly ID_types_e ID;
        public readonly byte[] Image = new byte[256];
        public ushort Fault_Codes;
        public bool Rebooting;
        // the image the bootloader received last, by address
        public SortedDictionary<uint, byte> Firmware = new SortedDictionary<uint, byte>();

        private NVM_List NVM = NVM_List.Allocate(2);
        // The cab asks for the standard height; a MODE command overrides it until EXIT_MODE.
        private Height_Preset_e Cab_Height = Height_Preset_e.normal;
        private System_Status_e Status = System_Status_e.Dead_Standard;
        private Mode_Ovrrd_Stat_e Mode_Override = Mode_Ovrrd_Stat_e.none;
        // the lever's true center, which the find-center move finds a while after it starts
        private ushort True_Center;
        private DateTime Find_Center_Started = DateTime.MaxValue;

        // engine running, vehicle stopped, ignition, enabled; raise and dump switches off
        private const ushort Control_Flags = 0xD800;
        private const ushort Valve_Voltage = 12600;

        private static readonly string[,] Settings = {
            { "Raise Spd Limit", "10" }, { "Raise Time Thresh", "5" }, { "Dump Spd Limit", "15" }, { "Dump Time Thresh", "5" },
            { "Tag Dump Spd Limit", "15" }, { "Tag Dump Time Thresh", "5" }, { "Ride Height", "2.0" }, { "Low Height", "-20.0" },
            { "Raise Height", "8.0" }, { "High Height Limit", "40.0" }, { "Low Height Limit", "-5.0" }, { "Angle Direction", "1" },
            { "Enable Ride Height when moving", "True" }, { "Angle Center", "512" }, { "Angle Scaling", "100" },
            { "Mfg Week/Year", "3219" }, { "Board Lot", "517" }, { "Board PN", "15922" }, { "Software Suffix", "-01E" },
            { "Valve Part No", "17500" }, { "Valve Suffix", "-02" }, { "Lever Length", "6.5" } };

        // The image through the datums' own conversions (EEPROM Format 2 at 128 comes with the list).
        public Simulated_Valve_Class(ID_types_e id, ushort software_pn)
        {
            ID = id;
            for (int i = 0; i < Settings.GetLength(0); i++)
                Set(Settings[i, 0], Settings[i, 1]);
            Set("Serial Number", (4100 + (byte)id).ToString());
            Set("Software PN", software_pn.ToString());
            foreach (Datum_Convert_Interface datum in NVM.NVM_Datum_Array)
                datum.ToBytes(Image, datum.Address);
            True_Center = (ushort)(Word("Angle Center") + 20);
        }

        private Datum_Convert_Interface Datum(string name)
        {
            ushort index = 0;
            NVM.Find(name, ref index);
            return NVM.NVM_Datum_Array[index];
        }

        private void Set(string name, string value)
        {
            if (!Datum(name).FromString(value))
                throw new ApplicationException(name + ": " + Datum(name).Last_Error_Message);
            Datum(name).Commit();
        }

        private short Word(string name)
        {
            return BitConverter.ToInt16(Image, Datum(name).Address);
        }

        // tenths of a degree: the ride height, plus the raised or lowered height when resting there
        private short Lever_Angle()
        {
            return (short)(Word("Ride Height") + (Status == System_Status_e.Dead_Raised ? Word("Raise Height") : Status == System_Status_e.Dead_Lowered ? Word("Low Height Limit") : 0));
        }

        public SV_Message Answer(ISV_Message request)
        {
            byte* frame = (byte*)request.Packet->data;
            SV_Message answer = null;
            string note;
            // pings, the status poll (Send_All_Ready) and the loader's wait (RTS_high): the process packet
            if (request is SV_Keep_Alive_Message)
            {
                answer = Process_Packet();
                note = "protocol " + request.Protocol_Option_bits + " -> PP " + Status + " " + Mode_Override;
            }
            else if (request is SV_Command_Message)
            {
                note = Command((cmnd_type_e)frame[7], frame[8]) + " -> protocol";
                answer = new SV_Keep_Alive_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None);
            }
            else if (request is SV_Request_Data_Read_Message || request is SV_Request_Data_Write_Message)
            {
                SV_Data_Message data_request = (SV_Data_Message)request;
                note = (request is SV_Request_Data_Write_Message ? "RDW " : "RDR ") + (data_request.Data_Type == Data_Type_Enum.Special_Locations ?
                    data_request.Spec_Data_ID.ToString() : data_request.Data_Type + " " + data_request.Address + "+" + data_request.Data_Count);
                answer = Data(data_request, request is SV_Request_Data_Write_Message);
                note += answer == null ? " -> not answered" : " -> DR";
            }
            else
                note = request.Format + " -> not answered";
            if (answer != null)
            {
                answer.Sender_ID = ID;
                answer.Next_ID = ID_types_e.Diagnostic_Computer;
            }
            Console.WriteLine("{0} {1}", (byte)ID, note);
            return answer;
        }

        private SV_Message Process_Packet()
        {
            SV_Process_Packet_Message answer = new SV_Process_Packet_Message(Globals.SV_Packet_Init((SV_Packet_Class*)Globals.@new((uint)sizeof(SV_Packet_Class)), (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct))));
            answer.Format = Format_ID_e.Process_Packet_Message;
            answer.MLength = 36;
            SV_Process_Packet_Message_Struct* data = answer.Process_Data;
            data->System_Status = (byte)((byte)Status | (byte)Mode_Override << 6);
            data->Next_Height = (byte)Cab_Height;
            data->Speed_State = (byte)speed_state_e.stopped;
            data->Fault_Codes = Fault_Codes;
            data->Control_Flags = Control_Flags;
            data->Lever_Angle = Lever_Angle();
            data->Valve_Voltage = Valve_Voltage;
            return answer;
        }

        private string Command(cmnd_type_e command, byte argument)
        {
            switch (command)
            {
                case cmnd_type_e.MODE:
                    Status = (System_Status_e)argument;
                    Mode_Override = Mode_Ovrrd_Stat_e.RS485;
                    return "MODE " + Status;
                case cmnd_type_e.EXIT_MODE:
                    Status = Datatypes.toSystem_Status(Cab_Height);
                    Mode_Override = Mode_Ovrrd_Stat_e.none;
                    return "EXIT_MODE";
                case cmnd_type_e.MOVE:
                    if ((Move_Type_Enum)argument == Move_Type_Enum.find_center_manual)
                        Find_Center_Started = DateTime.Now;
                    return "MOVE " + (Move_Type_Enum)argument;
                case cmnd_type_e.REBOOT:
                    Rebooting = true;
                    return "REBOOT";
            }
            return "command " + (byte)command;
        }

        // NVM reads and writes (a write stores the bytes, then answers with what is stored) and the
        // special locations; the answer echoes the request's descriptor.
        private SV_Message Data(SV_Data_Message request, bool write)
        {
            SV_Data_Message answer;
            if (request.Data_Type == Data_Type_Enum.Special_Locations && request.Spec_Data_ID == Spec_Data_ID_e.Find_Center)
            {
                answer = new SV_DR_Find_Center_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None);
                bool found = (DateTime.Now - Find_Center_Started).TotalSeconds > 1.5;
                answer.ToPacket<ushort>(found ? True_Center : (ushort)Word("Angle Center"), 0);
                answer.ToPacket<byte>((byte)(found ? 1 : 0), 2);
                answer.Data_Count = 3;
            }
            else if (request.Data_Type == Data_Type_Enum.NVM && request.Data_Count <= 32 && request.Address + request.Data_Count <= Image.Length)
            {
                if (write)
                    request.ArrFromPacket(0, request.Data_Count).CopyTo(Image, (int)request.Address);
                answer = new SV_Data_Response_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None);
                for (byte i = 0; i < request.Data_Count; i++)
                    answer.ToPacket<byte>(Image[request.Address + i], i);
                answer.Data_Count = request.Data_Count;
            }
            else
                return null;
            answer.Data_Type = request.Data_Type;
            answer.Spec_Data_ID = request.Spec_Data_ID;
            answer.Address = request.Address;
            return answer;
        }

        // After a REBOOT: the bootloader exchange of stubs/ds30Loader/clsds30Loader.cs. Waits 5 s for
        // HELLO (skipping other bytes), answers with the device ID 0x0410, stores each block with a good
        // checksum, and on END goes back on the bus keeping the image.
        public void Bootloader(Port_Class port)
        {
            const byte HELLO = 0xC1, BLOCK = 0xB1, END = 0xE1, ACK = 0x06, NAK = 0x15;
            Rebooting = false;
            DateTime give_up = DateTime.Now.AddSeconds(5);
            int b;
            do
                b = port.ReadByte(100);
            while (b != HELLO && DateTime.Now < give_up);
            if (b != HELLO)
            {
                Console.WriteLine("{0} bootloader: no HELLO, back on the bus", (byte)ID);
                return;
            }
            Firmware = new SortedDictionary<uint, byte>();
            for (; b != -1; b = port.ReadByte(10000))
            {
                if (b == HELLO)
                    port.Write(0xC2, 0x10, 0x04);
                else if (b == END)
                {
                    port.Write(ACK);
                    ushort sum = 0;
                    foreach (byte value in Firmware.Values)
                        sum += value;
                    Console.WriteLine("{0} bootloader: image of {1} bytes, sum 0x{2:X4}, back on the bus", (byte)ID, Firmware.Count, sum);
                    return;
                }
                else if (b == BLOCK)
                {
                    // address (4), length, then the data and the checksum
                    byte[] header = port.Read_Bytes(5, 1000), rest = header == null ? null : port.Read_Bytes(header[4] + 1, 1000);
                    if (rest == null)
                        break;
                    byte check = BLOCK;
                    foreach (byte value in header)
                        check += value;
                    foreach (byte value in rest)
                        check += value;
                    for (int i = 0; check == 0 && i < header[4]; i++)
                        Firmware[BitConverter.ToUInt32(header, 0) + (uint)i] = rest[i];
                    port.Write(check == 0 ? ACK : NAK);
                }
            }
            Console.WriteLine("{0} bootloader: the loader went quiet, back on the bus", (byte)ID);
        }
    }
}
