// The part of Globals for dump and CSV files: commit what a file read into the NVM lists,
// and turn a list of device IDs into the 14 "device available" flags.
namespace SellaLia
{
    public static unsafe partial class Globals
    {
        public static void commit_NVM(NVM_List[] multiNVM_Data, bool finalize, ref bool changed)
        {
            commit_NVM(multiNVM_Data, null, finalize, ref changed);
        }

        // Commits Next -> Last of the datums marked in writeEnabled (all of a device whose array is null);
        // finalize raises their Committed event, changed is set if any value changed.
        public static void commit_NVM(NVM_List[] multiNVM_Data, bool[][] writeEnabled, bool finalize, ref bool changed)
        {
            for (int i = 0; i < multiNVM_Data.Length; i++)
            {
                if (multiNVM_Data[i] == null) continue;
                Datum_Convert_Interface[] Datum_Array = multiNVM_Data[i].NVM_Datum_Array;
                bool[] enabled = (writeEnabled == null) ? null : writeEnabled[i];
                for (int j = 0; j < Datum_Array.Length; j++)
                {
                    if ((enabled != null) && !enabled[j]) continue;
                    bool datum_changed = false;
                    Datum_Array[j].Commit_postpone(&datum_changed);
                    if (finalize) Datum_Array[j].Commit_finalize(datum_changed);
                    changed |= datum_changed;
                }
            }
        }

        public static bool IDs_to_devices_available(byte[] ids, ref bool[] avail, ref string Errortext)
        {
            avail = new bool[14];
            foreach (byte id in ids)
            {
                if ((id >= 14) || avail[id])
                {
                    Errortext = string.Format("Invalid or repeated device ID {0}", id);
                    return false;
                }
                avail[id] = true;
            }
            return true;
        }
    }
}
