using System;
using System.Runtime.InteropServices;
using System.Text;


namespace SellaLia
{
    /// <summary>
    /// Common stuff for the signed 32-bit datum type SDWord.
    /// </summary>
   public abstract partial class SDWordDatumBase : SignedDatumBase
    {

        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool max_min_in_range_of() { return true; }
        #region Data Members
       #endregion
  
       #region Public Accessor Methods

       virtual public int Next_Value {
           get { return this.The_Next_Value; }
           set {
               bool valid;
               valid = this.IsInRange(value, ref this.Last_Error_Message_Value);
               
               if ((this.The_Next_Value != value) || this.NextValid != valid) { 
                   this.The_Next_Value = value; 
                   this.NextValid = valid;
                   this.raise_Next_Changed(this);
               }
           }
       }

       /// <summary>
       /// "Testing" should this be public ?
       /// </summary>
       virtual public int Last_Value {
           get { return this.The_Last_Value;  }
           set {
               this.LastValid = this.IsInRange(value);
               this.The_Last_Value = value;
               if (this.The_Next_Value != value) { 
                   raise_Next_Changed(this);
               }
           }
       }

       #endregion


       #region Methods
        /// <summary>
        /// Set default variables for signed 32-bit.
        /// </summary>
        public override void set_defaults_max_min() {
            this.default_min = int.MinValue;
            this.default_max = int.MaxValue;
        } 
        #endregion

        #region Constructors

        public SDWordDatumBase(string Name1,
           [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, Read_Only1)
        {
            return;
        }


        /// <summary>
        /// Datum Initialisation, given the address. Next_Value doesn't change
        /// </summary>
        public SDWordDatumBase(string Name1,
            System.ValueType Address1,
           [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, Address1, Read_Only1)
        {
            return;
        }

        /// <summary>
        /// Datum Initialisation, given the Min and Max values. Next_Value can be assigned min value, if value isn't in range.
        /// </summary>
        public SDWordDatumBase(string Name1,
            int min,
            int max,
           [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, min, max, Read_Only1)
        {
            return;
        }

        /// <summary>
        /// Datum Initialisation, given the Address and Min and Max values. Next_Value can be assigned min limit.
        /// </summary>
        public SDWordDatumBase(string Name1,
            System.ValueType Address1,
            int min,
            int max,
           [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, Address1, min, max, Read_Only1)
        {
            return;
        }

        /// <summary>
        /// Datum Initialisation, given the Min and Max values in functions. Next {value} will initially = {min}
        /// </summary>
        public SDWordDatumBase(string Name1,
            SignedDatumBase.Get_Limit_Delegate min,
            SignedDatumBase.Get_Limit_Delegate max,
            [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, min, max, Read_Only1)
        {
            return;
        }

        /// <summary>
        /// Datum Initialisation, given the Address and Min and Max values in functions. Next {val} will initially = {min}
        /// </summary>
        public SDWordDatumBase(string Name1,
            System.ValueType Address1,
            SignedDatumBase.Get_Limit_Delegate min,
            SignedDatumBase.Get_Limit_Delegate max,
            [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            :
            base(Name1, Address1, min, max, Read_Only1)
        {
            return;
        }

        #endregion

        #region Pickling

        /// <summary>
        ///  OVERRIDE and expose with derived type
        ///  Reads the value from Message at message_offset and assigns it to Next_Value.
        /// </summary>
        public override void FromPacket(ref  SV_Data_Message Message, byte message_offset)
        {
            Next_Value = Message.FromPacket<int>(message_offset);

            return;
        }


        /// <summary>
        /// OVERRIDE and expose with derived type
        /// Checks whether the value in Message at message_offset equals Next_Value.
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="message_offset"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            return (Message.FromPacket<int>(message_offset) == this.The_Next_Value);
        }


        /// <summary>
        /// OVERRIDE and expose with derived type
        ///  Writes the requested value to Message at message_offset.
        /// </summary>
        public override void ToPacket(ref SV_Data_Message Message,
            byte message_offset,
            Datum_Value_Enum which)
        {
            switch (which) {
                case (Datum_Value_Enum.Last_Value):
                    Message.ToPacket((int)this.The_Last_Value, message_offset);
                    break;
                case (Datum_Value_Enum.Next_Value):
                    Message.ToPacket((int)this.The_Next_Value, message_offset);
                    break;
            }

        } 

        /// <summary>
        /// Reads Next_Value from ByteArray[Offset] onwards, little-endian.
        /// </summary>
        public override void FromBytes(byte[] ByteArray, ushort Offset)
        {
            Next_Value = BitConverter.ToInt32(ByteArray, Offset);
        }

        /// <summary>
        /// Writes the requested value to ByteArray[Offset] onwards, little-endian.
        /// </summary>
        public override void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which)
        {
            switch (which) {
                case (Datum_Value_Enum.Last_Value):
                    BitConverter.GetBytes(this.The_Last_Value).CopyTo(ByteArray, Offset);
                    break;
                case (Datum_Value_Enum.Next_Value):
                    BitConverter.GetBytes(this.The_Next_Value).CopyTo(ByteArray, Offset);
                    break;
            }
        }

        #endregion
        #region Error Checking Conversions
        public override void generate_ErrorMessage_Generic() {
            StringBuilder sb = new StringBuilder(); 
            sb.AppendFormat("Range is {0} to {1}",this.Min_Value(),this.Max_Value() );
            this.Error_Message_Generic = sb.ToString(); 

        }
        #endregion


        #region String conversions 
        /// <summary>
        /// Parse an signed long string into a value. since we're implementing a 
        /// specific data representation with  limits the whole things gets complicated
        /// and messy// OVERRIDE and expose with derived type
        /// </summary>
        /// <param name="InputString"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool FromString(string InputString)
        {
            int answer = 0;
            if (ConvertStringTo(InputString, ref answer, ref this.Last_Error_Message_Value))
            {
                this.Next_Value = answer;
                return true;
            }
            else return false;
        }

        /// <summary>
        /// Parse a decimal string into a value of this type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool ConvertStringTo(string InputString, ref int ConvertedInput, ref string Warning)
        {
            if (Int32.TryParse(InputString, out ConvertedInput)) { return true; }
            Warning = String.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        /// <summary>
        /// OVERRIDE and expose with derived type
        /// Convert the requested value to string using default ToString converstions
        /// </summary>
        /// <returns></returns>
        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    return this.The_Last_Value.ToString();
                case (Datum_Value_Enum.Next_Value):
                    return this.The_Next_Value.ToString();
                default: throw new System.ApplicationException("Invalid Enum value in ToString()");
            }
        }

        /// <summary>
        /// // OVERRIDE and expose with derived type
        /// Convert the requested value to string with format 
        /// </summary>
        /// <returns></returns>
        public override string ToString(Datum_Value_Enum which, string format)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    return this.The_Last_Value.ToString(format);
                case (Datum_Value_Enum.Next_Value):
                    return this.The_Next_Value.ToString(format);
                default: throw new System.ApplicationException("Invalid Enum value in ToString()");
            }

        }
        #endregion
        #region Range checking
        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="InputString"></param>
        /// <param name="Error_Message"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(string InputString, ref string Error_Message)
        {
            int converted_value = 0;
            if (ConvertStringTo(InputString, ref converted_value,ref Error_Message))
            {
                return IsInRange(converted_value, ref Error_Message);
            }
            else return false;
        }



        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="Error_Message"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(int val, ref string Error_Message)
        {
            StringBuilder sb = new StringBuilder(); 

            // val is of this type, is this required ?
            if (val > this.Max_Value()) {
                if (this.max_min_init_status == Max_Min_Init_Enum.Delegates) { this.generate_ErrorMessage_Generic(); }
                sb.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = sb.ToString();
                return false;
            }
            else
                if (val < this.Min_Value()) {
                if (this.max_min_init_status == Max_Min_Init_Enum.Delegates) { this.generate_ErrorMessage_Generic(); }
                sb.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                Error_Message = sb.ToString();
                return false;
                }
            else {
                    Error_Message = "";
                    return true; 
            }


        }

        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(int val) { return (val <= this.Max_Value() && val >= this.Min_Value()); }

        #endregion
        #region Comparators For converting pickled etc to on being deserialized to the other

        /// <summary>
        /// Compare 2 signed 32-bit datums to check for content equality
        /// </summary>
        /// <param name="Other"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            return
                (this.Address == Other.Address) &&
                (this.Last_Value == ((SDWordDatumBase)Other).Last_Value) &&
                (this.Next_Value == ((SDWordDatumBase)Other).Next_Value);
        }

        #endregion
        #region Changers
        /// <summary>
        /// Commit Next Value to Last  and set flag if changed OVERRIDE and expose with derived type
        /// </summary>
        /// <returns></returns>
        public override unsafe void Commit_postpone(bool* changed)
        {
            int the_val = this.The_Next_Value;
            if ((this.The_Last_Value == the_val) && (this.LastValid == this.NextValid))
            {
                *changed = false;
                return;
            }
            else
            {
                this.The_Last_Value = the_val;
                this.LastValid = this.NextValid;
                *changed = true;
                return;
            }

        }

        /// <summary>
        /// Revert the change in next value to be the last one - OVERRIDE and expose with derived type
        /// </summary>
        /// <returns></returns>
        public override unsafe void Revert_postpone(bool* changed)
        {
            int the_val = this.The_Last_Value;
            if ((this.The_Next_Value == the_val) && (this.NextValid == this.LastValid))
            {
                *changed = false;
                return;
            }
            else
            {
                this.The_Next_Value = the_val;
                this.NextValid = this.LastValid;
                *changed = true;
                return;

            }
        }
        #endregion

        public object CopyDatum()
        {
            SDWord_Datum answer;

            if (this.max_min_init_status == Max_Min_Init_Enum.Delegates) {
                answer = new SDWord_Datum(this.Name, this.Address, this.Min_Value, this.Max_Value, this.Read_Only);
            }
            else {
                int max, min; 
                max = this.default_max;
                min = this.default_min;
                answer = new SDWord_Datum(this.Name, this.Address, min, max, this.Read_Only);
            } 
            answer.Next_Value = this.Last_Value;

            answer.Commit();
            
            answer.Next_Value = this.Next_Value;
            return answer;
        }

    }
}
