/*
 * Byte-sized reasons for breaking off: none (0), shutdown (1) or suspend (2).
 */
namespace SellaLia
{
    public enum Break_Reason_Enum : byte {
        None             = 0,
        /// <summary>
        /// Alias of None, so Not_Breaking and None share the value 0 and compare equal.
        /// </summary>
        Not_Breaking     = None,
        Shutdown         = 1,
        Suspend          = 2
    };
}
