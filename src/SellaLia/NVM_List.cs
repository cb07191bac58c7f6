using System;
using System.Collections.Generic;
using System.Text;

namespace SellaLia {
    public abstract partial class NVM_List : ICloneable {
        public Datum_Convert_Interface[] NVM_Datum_Array;
        public Dictionary<ushort , ushort> NVM_Data_Array_A_to_I;
        protected UWord_Datum The_Format_Datum;

        // Derived classes have a SupportedFormat() according to which version they are.
        abstract public ushort SupportedFormat { get; }

        static public ushort Latest_EEPROM_Format {
            get { return 2; }
        }
        static public bool isSupportedFormat( ushort version ) {
            return version == 1 || version == 2 ;
        }

        static public bool getLength_Bytes(ushort EEPROM_format, ref ushort length) {
            switch (EEPROM_format) {
                case 1: length = 256; return true;
                case 2: length = 256; return true;
            }
            return false;
        }
        static public bool getField_Count(ushort EEPROM_format, ref ushort count) {
            switch (EEPROM_format) {
                case 1: count = 125; return true;
                case 2: count = 126; return true;
            }
            return false;
        }

        static public NVM_List Allocate(ushort EEPROM_format) {
            switch (EEPROM_format) {
                case 1: return new NVM_List_v1();
                case 2: return new NVM_List_v2();
            }
            return null;
        }

        protected void Build_Data_Array_Address_to_Index_Dictionary(Datum_Convert_Interface[] Data_Array) {
            NVM_Data_Array_A_to_I = new Dictionary<ushort, ushort>();

            for (ushort i = 0; i < Data_Array.Length; i++) {
                NVM_Data_Array_A_to_I.Add(Data_Array[i].Address, i);
            }
        }

        public NVM_List() {
            NVM_Datum_Array = null;
            NVM_Data_Array_A_to_I = null;
            UDWord_Datum.clear_next_address();
        }

        protected NVM_List(Datum_Convert_Interface[] _NVM_Datum_Array) {
            NVM_Datum_Array = _NVM_Datum_Array;
            Build_Data_Array_Address_to_Index_Dictionary(_NVM_Datum_Array);
        }

        abstract public Object Clone();

        static public UWord_Datum EEPROM_Format() { return new UWord_Datum("EEPROM Format", (ushort)128, false); }

        /// <summary> Use this if you need the device to report a format value.</summary>
        public ushort Format_ID() { return The_Format_Datum.Last_Value; }


        // Finds elements in the NVM_Datum_Array, actual elements not their clones.
        // returns false if any of the names was not found
        public bool Find( string[] Names, List<Datum_Convert_Interface> Items, ref string ErrorMessage ) {
            if (Items == null) Items = new List<Datum_Convert_Interface>();

            StringBuilder sb = new StringBuilder();
            for (ushort i = 0; i < Names.GetLength(0); i++) {

                bool found = false;

            Datum_Convert_Interface[] datums = this.NVM_Datum_Array;
            for (int k = 0; k < datums.Length; k++) {
                Datum_Convert_Interface item = datums[k];
                if (Names[i].Equals(item.Name)) { found = true; Items.Add(item); break; }
            }

                if (!found) {
                    if (sb.Length == 0)
                        sb.AppendFormat("The following weren't found in NVM_Datum_Array: \"{0}\"", Names[i]);
                    else
                        sb.AppendFormat(", \"{0}\"", Names[i]);
                }
            }

            String s = sb.ToString();
            ErrorMessage = s;
            if (string.IsNullOrEmpty(s))
                return true;

            return false;
        }

        // Finds elements in THIS NVM_Datum_Array, return actual element not its clone.
        public bool Find( string Name, ref ushort index ) {
            return Find(Name, this.NVM_Datum_Array, ref index);
        }

        public static bool Find( string Name, Datum_Convert_Interface[] list, ref ushort index ) {
            for (ushort i = 0; i <= list.GetUpperBound(0); i++)
                if (list[i].Name == Name) { index = i; return true; }
            return false;
        }

        /// <summary> This assembles clone copies into list in the order of the names supplied. </summary>
        public List<Datum_Convert_Interface> Return_Copy( bool Read_Only1, string[] data_names){
            List<Datum_Convert_Interface> copies = new List<Datum_Convert_Interface>();

            for (ushort i = 0; i < data_names.GetLength(0); i++) {
                bool found = false;
                foreach (Datum_Convert_Interface e in this.NVM_Datum_Array) {
                    if (data_names[i].Equals(e.Name)) {
                        Datum_Convert_Interface clone = (Datum_Convert_Interface)e.Clone();
                        clone.Read_Only = Read_Only1;       // if read only, then Set() wont work. 
                        copies.Add(clone);
                        found = true;
                        break;
                    }
                }
                if (!found) {
                    StringBuilder errorBuilder = new StringBuilder();
                    errorBuilder.AppendFormat("Data name \"{0}\" not found in NVM_Datum_Array", data_names[i]);
                    throw new Exception(errorBuilder.ToString());
                }
            }
            return copies;
        }

        /// <summary> Finishes the commits postponed while the packets came in: raises Operation for each datum si..ei that changed. </summary>
        public static void Commit_finalize(Datum_Convert_Interface[] Datum_Array, bool[] changed, ushort Datum_Array_si, ushort Datum_Array_ei) {
            for (ushort i = Datum_Array_si; i <= Datum_Array_ei; i++)
                Datum_Array[i].Commit_finalize(changed[i]);
        }

        /// <summary> Used to create a message with data to write out in a SV_Request_Data_Write_Message message; </summary>
        public void Data_Array_To_Packet(ushort Datum_Array_si, ushort Datum_Array_ei, ref SV_Request_Data_Write_Message Message) { Data_Array_To_Packet(this.NVM_Datum_Array,Datum_Array_si,Datum_Array_ei,ref Message); }

        public void Data_Array_To_Packet(ushort Datum_Array_si, ushort Datum_Array_ei, ref SV_Request_Data_Write_Message Message, Datum_Value_Enum which) { Data_Array_To_Packet(this.NVM_Datum_Array, Datum_Array_si, Datum_Array_ei, ref Message, which); }

        public static void Data_Array_To_Packet(Datum_Convert_Interface[] Datum_Array, ushort Datum_Array_si, ushort Datum_Array_ei, ref SV_Request_Data_Write_Message Message) {
            Data_Array_To_Packet(Datum_Array, Datum_Array_si, Datum_Array_ei, ref Message, Datum_Value_Enum.Last_Value);
        }

        public void Packet_To_Data_Array(SV_Data_Response_Message Message, ushort Message_i, ushort DestArray_i, bool[] changed){
            Packet_To_Data_Array(Message, Message_i, NVM_Datum_Array, DestArray_i, changed);
        }


    }
}

namespace SellaLia {
    // The packet statics: a datum array read from and written to data messages, at most 32 data bytes each.
    public abstract partial class NVM_List {
        /// <summary> Fills an NVM write request with the datums si..ei (contiguous addresses). </summary>
        public static void Data_Array_To_Packet(Datum_Convert_Interface[] Datum_Array, ushort Datum_Array_si, ushort Datum_Array_ei, ref SV_Request_Data_Write_Message Message, Datum_Value_Enum which) {
            SV_Data_Message data_message = Message;
            byte offset = 0;
            for (ushort i = Datum_Array_si; i <= Datum_Array_ei; i++) {
                Datum_Array[i].ToPacket(ref data_message, offset, which);
                offset += Datum_Array[i].Data_Size;
            }
            Message.Data_Type = Data_Type_Enum.NVM;
            Message.Address = Datum_Array[Datum_Array_si].Address;
            Message.Data_Count = offset;
        }

        /// <summary> Reads the data response into the datums from DestArray_i on (Next_Value), committing them; changed gets which changed. </summary>
        public static unsafe void Packet_To_Data_Array(ISV_Message Message, ushort Message_i, Datum_Convert_Interface[] Datum_Array, ushort DestArray_i, bool[] changed) {
            SV_Data_Message data_message = (SV_Data_Message)Message;
            for (ushort i = DestArray_i, offset = Message_i; i < Datum_Array.Length && offset < data_message.Data_Count; offset += Datum_Array[i].Data_Size, i++) {
                Datum_Array[i].FromPacket(ref data_message, (byte)offset);
                fixed (bool* changed_i = &changed[i])
                    Datum_Array[i].Commit_postpone(changed_i);
            }
        }

        /// <summary> After a write: true when the data response holds the datums' next values, which are then committed. </summary>
        public static unsafe bool Packet_Verify_Commit(ISV_Message Message, ushort Message_i, Datum_Convert_Interface[] Datum_Array, ushort DestArray_i, bool[] changed) {
            SV_Data_Message data_message = (SV_Data_Message)Message;
            ushort i, offset;
            for (i = DestArray_i, offset = Message_i; i < Datum_Array.Length && offset < data_message.Data_Count; offset += Datum_Array[i].Data_Size, i++)
                if (!Datum_Array[i].MatchesPacket(ref data_message, (byte)offset))
                    return false;
            for (i = DestArray_i, offset = Message_i; i < Datum_Array.Length && offset < data_message.Data_Count; offset += Datum_Array[i].Data_Size, i++)
                fixed (bool* changed_i = &changed[i])
                    Datum_Array[i].Commit_postpone(changed_i);
            return true;
        }
    }
}
