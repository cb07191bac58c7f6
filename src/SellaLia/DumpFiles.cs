// Dump files (.dmp): the NVM images of all valves found on the bus, version 1 and 2 writers and readers.
//
// Layout (numbers little-endian):
//   13 bytes  DumpRoutines.DumpFile_Header, ASCII "QuaveVik Dump"         (DumpRoutines.readDumpFile_Header)
//   1 byte    file version (1, 2) in the high nibble, device count n in the low nibble
//   19 bytes  date/time code, ASCII "yyyy-MM-dd HH:mm:ss"                 (readInitial)
//   2 bytes   EEPROM format of the NVM lists (NVM_List.SupportedFormat)   (readInitial)
//   n bytes   the devices' IDs (0..13), ascending                         (readInitial)
//   then per device, in that order:
//     NVM image (NVM_List.getLength_Bytes, 256 bytes): each datum's Last value at its address
//     version 2 only: one byte per datum in NVM_Datum_Array order, 1 = write enabled
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace SellaLia
{
  public class WriteDumpFile_v1
  {
    protected string filepath;
    protected bool[] devices_available;
    protected bool write_enable_default;
    protected FileStream fh;

    public WriteDumpFile_v1(string _filepath, bool[] _devices_available)
    {
      filepath = _filepath;
      devices_available = _devices_available;
    }

    protected virtual byte fileVersion { get { return 1; } }

    public bool open(ref string Errortext)
    {
      try
      {
        fh = new FileStream(filepath, FileMode.Create);
      }
      catch (Exception ex)
      {
        Errortext = String.Format("Cannot open file \"{0}\" for writing.  Exception: {1}", filepath, ex.Message);
        return false;
      }
      return true;
    }

    public bool write(NVM_List[] multiNVM_Data, ref string Errortext)
    {
      return write_file(multiNVM_Data, null, ref Errortext);
    }

    // writes the whole file and closes it
    protected bool write_file(NVM_List[] multiNVM_Data, bool[][] writeEnabled, ref string Errortext)
    {
      uint subarray_length = 0;
      ushort length = 0;
      List<byte> ids = new List<byte>();

      try
      {
        if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, devices_available, ref Errortext))
        {
          return false;
        }
        for (byte i = 0; i < 14; i++)
        {
          if (devices_available[i]) ids.Add(i);
        }
        ushort format = multiNVM_Data[ids[0]].SupportedFormat;
        NVM_List.getLength_Bytes(format, ref length);

        byte[] header = Encoding.ASCII.GetBytes(DumpRoutines.DumpFile_Header);
        fh.Write(header, 0, header.Length);
        fh.WriteByte((byte)((fileVersion << 4) | ids.Count));
        byte[] date_time_code = Encoding.ASCII.GetBytes(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
        fh.Write(date_time_code, 0, date_time_code.Length);
        fh.Write(BitConverter.GetBytes(format), 0, 2);
        fh.Write(ids.ToArray(), 0, ids.Count);

        foreach (byte id in ids)
        {
          Datum_Convert_Interface[] Datum_Array = multiNVM_Data[id].NVM_Datum_Array;
          byte[] image = new byte[length];
          foreach (Datum_Convert_Interface datum in Datum_Array)
          {
            datum.ToBytes(image, datum.Address, Datum_Value_Enum.Last_Value);
          }
          fh.Write(image, 0, length);

          if (fileVersion == 2)
          {
            for (int j = 0; j < Datum_Array.Length; j++)
            {
              bool enabled = ((writeEnabled == null) || (writeEnabled[id] == null)) ? write_enable_default : writeEnabled[id][j];
              fh.WriteByte((byte)(enabled ? 1 : 0));
            }
          }
        }
      }
      catch (Exception ex)
      {
        Errortext = String.Format("Error when writing to file \"{0}\" - Exception: {1}", filepath, ex.Message);
        return false;
      }
      finally
      {
        if (fh != null) fh.Close();
        fh = null;
      }
      return true;
    }
  }

  public class WriteDumpFile_v2 : WriteDumpFile_v1
  {
    // _write_enable_default: the write enable stored for a device given no write enable array
    public WriteDumpFile_v2(string _filepath, bool[] _devices_available, bool _write_enable_default)
      : base(_filepath, _devices_available)
    {
      write_enable_default = _write_enable_default;
    }

    protected override byte fileVersion { get { return 2; } }

    public bool write(NVM_List[] multiNVM_Data, bool[][] writeEnabled, ref string Errortext)
    {
      return write_file(multiNVM_Data, writeEnabled, ref Errortext);
    }
  }

  public class ReadDumpFile_v1Class : ReadDumpFileClass
  {
    // where the first device's image starts
    protected long data_offset;

    public ReadDumpFile_v1Class(string _filepath, byte _device_count) : base(_filepath, _device_count)
    {
    }

    public override uint fileVersion { get { return 1; } }

    public override bool readInitial(FileStream fh, ref string Errortext)
    {
      byte[] date_time = new byte[19];
      byte[] format = new byte[2];
      byte[] ids = new byte[device_count];

      if ((fh.Read(date_time, 0, date_time.Length) != date_time.Length) || (fh.Read(format, 0, 2) != 2) || (fh.Read(ids, 0, ids.Length) != ids.Length))
      {
        Errortext = String.Format("Dump file \"{0}\" is damaged: it ends in its header", filepath);
        return false;
      }
      date_time_code = Encoding.ASCII.GetString(date_time);
      the_EEPROM_format = BitConverter.ToUInt16(format, 0);
      if (!NVM_List.isSupportedFormat(the_EEPROM_format))
      {
        Errortext = String.Format("Dump file \"{0}\": EEPROM format {1} not supported", filepath, the_EEPROM_format);
        return false;
      }
      if (!Globals.IDs_to_devices_available(ids, ref availMultiDevice, ref Errortext))
      {
        return false;
      }
      NVM_Data_array_i = ids;
      data_offset = fh.Position;
      return true;
    }

    public bool read(NVM_List[] multiNVM_Data, ref string Errortext, ref bool changed)
    {
      return read_devices(multiNVM_Data, null, true, ref Errortext, ref changed);
    }

    // Reads each device's image into the Next values of its datums (all, or only the write enabled ones)
    // and, when writeEnabled is given, its write enables; changed is set if a value differs from Last.
    protected bool read_devices(NVM_List[] multiNVM_Data, bool[][] writeEnabled, bool all, ref string Errortext, ref bool changed)
    {
      uint subarray_length = 0;
      ushort length = 0;
      FileStream fh = null;

      if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, availMultiDevice, ref Errortext))
      {
        return false;
      }
      NVM_List.getLength_Bytes(the_EEPROM_format, ref length);
      try
      {
        fh = new FileStream(filepath, FileMode.Open, FileAccess.Read);
        fh.Position = data_offset;
        foreach (byte id in NVM_Data_array_i)
        {
          Datum_Convert_Interface[] Datum_Array = multiNVM_Data[id].NVM_Datum_Array;
          byte[] image = new byte[length];
          byte[] enables = new byte[Datum_Array.Length];

          if (multiNVM_Data[id].SupportedFormat != the_EEPROM_format)
          {
            Errortext = String.Format("Dump file \"{0}\" has EEPROM format {1}, device {2} has {3}", filepath, the_EEPROM_format, id, multiNVM_Data[id].SupportedFormat);
            return false;
          }
          if ((fh.Read(image, 0, length) != length) || ((fileVersion == 2) && (fh.Read(enables, 0, enables.Length) != enables.Length)))
          {
            Errortext = String.Format("Dump file \"{0}\" is damaged: it ends in the data of device {1}", filepath, id);
            return false;
          }
          if (writeEnabled != null)
          {
            writeEnabled[id] = Array.ConvertAll(enables, e => e != 0);
          }
          for (int j = 0; j < Datum_Array.Length; j++)
          {
            if (all || (enables[j] != 0))
            {
              Datum_Array[j].FromBytes(image, Datum_Array[j].Address);
              changed |= Datum_Array[j].DidChange;
            }
          }
        }
      }
      catch (Exception ex)
      {
        Errortext = String.Format("Problem reading file \"{0}\" exception: {1}", filepath, ex.Message);
        return false;
      }
      finally
      {
        if (fh != null) fh.Close();
      }
      return true;
    }
  }

  public class ReadDumpFile_v2Class : ReadDumpFile_v1Class
  {
    public ReadDumpFile_v2Class(string _filepath, byte _device_count) : base(_filepath, _device_count)
    {
    }

    public override uint fileVersion { get { return 2; } }

    // only the write enabled datums: applies the file over the valves' current values
    public bool read(NVM_List[] multiNVM_Data, ref bool[][] writeEnabled, ref string Errortext, ref bool changed)
    {
      if (writeEnabled == null) writeEnabled = DumpRoutines.AllocDevWriteEnArr();
      return read_devices(multiNVM_Data, writeEnabled, false, ref Errortext, ref changed);
    }

    // every datum, whether write enabled or not
    public bool readAll(NVM_List[] multiNVM_Data, ref bool[][] writeEnabled, ref string Errortext, ref bool changed)
    {
      if (writeEnabled == null) writeEnabled = DumpRoutines.AllocDevWriteEnArr();
      return read_devices(multiNVM_Data, writeEnabled, true, ref Errortext, ref changed);
    }
  }
}
