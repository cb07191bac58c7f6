/*
 * Callback reporting, for one ID_types_e entry, whether a device was found, with the flag
 * marshalled as one byte.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    public delegate void Device_Found_Delegate(ID_types_e index, [MarshalAs(UnmanagedType.U1)]bool found);
}
