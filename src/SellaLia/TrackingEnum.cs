// The state of a tracked message's response (TX_Tracking_Struct.Manage_Tracking).
namespace SellaLia
{
    public enum TrackingEnum
    {
        NoTracking,
        StillTracking,
        RXTimedOut
    };
}
