/*
 * Three results a packet builder can report: still building, done, or an unknown packet type.
 */
namespace SellaLia
{
    public enum BuildPacket_Enum {
        Building,
        Done,
        Unknown_Pkt_Type
    };
}
