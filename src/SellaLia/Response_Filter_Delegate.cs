/*
 * Predicate over a message, returning a bool marshalled as one byte.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    [return: MarshalAs(UnmanagedType.U1)]
    public delegate bool Response_Filter_Delegate(ISV_Message Message);

}
