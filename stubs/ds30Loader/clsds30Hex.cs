// Stands in for the outside "ds30 Loader" library: reads an Intel HEX file into a memory image.
using System;
using System.Collections.Generic;
using System.IO;

namespace ds30Loader
{
    public class clsds30Hex
    {
        public string filename;

        // Byte address -> byte, filled by ParseHexFile.
        internal SortedDictionary<uint, byte> image = new SortedDictionary<uint, byte>();

        // Records: data (00), end of file (01), extended segment (02) and linear (04) address;
        // start addresses (03, 05) are skipped. A bad record or a missing end of file fails the parse
        // with a ParseHexFile event that says which line. option and level are not used here.
        public void ParseHexFile(clsds30ParseSettings settings, bool option, int level, ref bool result)
        {
            result = false;
            image.Clear();
            string[] lines;
            try
            {
                lines = File.ReadAllLines(filename);
            }
            catch (Exception ex)
            {
                clsds30Events.Raise(clsds30EventArgs.OperationType.OpenHexFile, clsds30EventArgs.EventType.Failed, 0, ex.Message);
                return;
            }
            uint baseAddress = 0;
            for (int n = 0; n < lines.Length; n++)
            {
                string line = lines[n].Trim();
                if (line.Length == 0)
                {
                    continue;
                }
                byte[] record = null;
                if (line[0] == ':' && line.Length >= 11 && line.Length % 2 == 1)
                {
                    record = new byte[(line.Length - 1) / 2];
                    try
                    {
                        for (int i = 0; i < record.Length; i++)
                        {
                            record[i] = Convert.ToByte(line.Substring(1 + 2 * i, 2), 16);
                        }
                    }
                    catch (FormatException)
                    {
                        record = null;
                    }
                }
                string error = null;
                byte sum = 0;
                if (record == null || record.Length != record[0] + 5)
                {
                    error = "not a record";
                }
                else
                {
                    foreach (byte b in record)
                    {
                        sum += b;
                    }
                    if (sum != 0)
                    {
                        error = "checksum error";
                    }
                }
                if (error == null)
                {
                    uint address = (uint)(record[1] << 8 | record[2]);
                    switch (record[3])
                    {
                    case 0:
                        for (int i = 0; i < record[0]; i++)
                        {
                            image[baseAddress + address + (uint)i] = record[4 + i];
                        }
                        break;
                    case 1:
                        result = true;
                        return;
                    case 2:
                    case 4:
                        if (record[0] != 2)
                        {
                            error = "bad address record";
                            break;
                        }
                        baseAddress = (uint)(record[4] << 8 | record[5]) << (record[3] == 2 ? 4 : 16);
                        break;
                    case 3:
                    case 5:
                        break;
                    default:
                        error = "unknown record type " + record[3];
                        break;
                    }
                }
                if (error != null)
                {
                    clsds30Events.Raise(clsds30EventArgs.OperationType.ParseHexFile, clsds30EventArgs.EventType.Failed, 0, "line " + (n + 1) + ": " + error);
                    return;
                }
            }
            clsds30Events.Raise(clsds30EventArgs.OperationType.ParseHexFile, clsds30EventArgs.EventType.Failed, 0, "no end of file record");
        }
    }
}
