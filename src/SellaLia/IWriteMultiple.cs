/*
 * Writer contract that takes an array of NVM_List per write; open, write and close each return
 * success as a one-byte bool and pass error text back by ref.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    public interface IWriteMultiple
    {
        [return: MarshalAs(UnmanagedType.U1)]
        bool open(ref string Errortext);
        [return: MarshalAs(UnmanagedType.U1)]
        bool write(NVM_List[] multiNVM_Data, ref string Errortext);
        [return: MarshalAs(UnmanagedType.U1)]
        bool close(ref string Errortext);
        string FilePath { get; }
    }
}
