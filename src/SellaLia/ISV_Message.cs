/*
 * Contract for a protocol message: header fields for length, sequence, sender and next ID, format
 * and option bits, plus a response filter, a response timeout, tracking data and a raw pointer to
 * its packet. Bool results and parameters are marshalled as one byte.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    public unsafe interface ISV_Message
    {
        byte MLength { get; set; }
        Response_Filter_Delegate Response_Filter { get; set; }
        byte Seq { get; set; }
        ID_types_e Next_ID { get; set; }
        Protocol_Option_Bits_e Protocol_Option_bits { get; set; }
        Format_ID_e Format { get; set; }
        ID_types_e Sender_ID { get; set; }
        /// <summary>
        /// Read-only here, unlike the other header fields.
        /// </summary>
        uint Response_Timeout { get; }
        TX_Tracking_Struct Tracking { get; set; }
        /// <summary>
        /// Raw pointer to the packet, so reading or setting it requires an unsafe context.
        /// </summary>
        unsafe SV_Packet_Class* Packet { get; set; }

        unsafe void setAsReceived(byte* _CRC_buffer);
        void setAsReceived();
        void setAsTransmitted();
        [return: MarshalAs(UnmanagedType.U1)]
        bool Default_Response_Filter(ISV_Message Message_Packet);
        string ToCSV([MarshalAs(UnmanagedType.U1)]bool full_line);
        string ToCSV();
        string ToString();
        void Copy_Packet_From(ISV_Message Template); //High level interface to packet copy.
    }
}
