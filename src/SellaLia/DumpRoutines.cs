using System;
using System.Text;
using System.Windows.Forms;

namespace SellaLia
{
  public static class DumpRoutines
  {
    public static Boolean ConvertDMPtoCSV(string sourcefilepath, string destfilepath, ref string Errortext, ref Boolean changed)
    {
      uint version = 0;   // file version
      ReadDumpFileClass DumpFile;    // class to read dump file
      NVM_List[] multiNVM_Data;   // dump data is stored here
      StringBuilder sbErrors = new StringBuilder();   // keep track of any error msgs.
      WriteMultiWriteColCSV csvWriter;   // write CSV file object

      // open dump file for read
      DumpFile = ReadDumpFileClass.openDumpFile(sourcefilepath, ref version, ref Errortext);
      if (DumpFile == null)
      {
        return false;
      }

      // Since multi-valve format is all supported modes, just create that object.
      //  it will be left empty for any single valve formats but will still write
      //  single format to file.
      csvWriter = new WriteMultiWriteColCSV(destfilepath, DumpFile.Devices_Available);

      // Open CSV file for write
      if (!csvWriter.open(ref Errortext))
      {
        return false;
      }

      //  allocate memory.
      multiNVM_Data = AllocMultiNVMArr();

      // Now read dump file from HDD to multinvmData
      bool[] devices_available = DumpFile.Devices_Available;

      for (int i = 0; i < devices_available.GetLength(0); i++)
      {
        if (devices_available[i])
        {
          multiNVM_Data[i] = NVM_List.Allocate(DumpFile.EEPROM_Format);
        }
      }

      if (version == 1)
      {
        // Read dump file to multiNVM object, read dump file is dumb, it doesn't know 3100 from 3300
        // so not device specific datum by allocated yet.
        if (!((ReadDumpFile_v1Class)DumpFile).read(multiNVM_Data, ref Errortext, ref changed))
        {
          return false;
        }

        // convert datums to device specific and convert from "dump" version1 to "dump" version2
        Globals.commit_NVM(multiNVM_Data, true, ref changed);

        // write CSV data to file
        csvWriter.Comments = DumpFile.DateTimeCode;
        if (!csvWriter.write(multiNVM_Data, ref Errortext)) { return false; }
        
      }
      else if (version == 2)
      {
        bool[][] multiDevWriteEnArr = null;   // write enables are stored here

        // pre allocate write enable array and set data to defaults
        multiDevWriteEnArr = AllocDevWriteEnArr();
        
        // Read dump file to multiNVM object and multiDevWriteEnArr object
        if (!((ReadDumpFile_v2Class)DumpFile).readAll(multiNVM_Data, ref multiDevWriteEnArr, ref Errortext, ref changed))
        {
          return false;
        }

        csvWriter.Comments = DumpFile.DateTimeCode;
        // convert datums to device specific
        Globals.commit_NVM(multiNVM_Data, multiDevWriteEnArr, true, ref changed);
        // write to file
        if (!csvWriter.write(multiNVM_Data, multiDevWriteEnArr, ref Errortext)) 
        { return false; }

      }
      else
      {
        throw new System.ApplicationException("Invalid dump file type");
      }
      return true;
    }
    
    public static Boolean ConvertCSVtoDMP(string sourcefilepath, string destfilepath, ref string Errortext, ref string Warningtext, ref Boolean changed)
    {
      ReadCSV valveCSV;   // CSV read object
      int i;
      bool[] devices_avail;
      bool[][] multiDevWriteEnArr = null;   // default is writes are enabled
      StringBuilder sbErrors = new StringBuilder();   // keep track of any error msgs.
      
      // open CSV file
      valveCSV = new ReadCSV(sourcefilepath);
      if (!valveCSV.open(ref Errortext))
      {
        return false;
      }

      // get the CSV file format
      if (valveCSV.fileType == SavedValvesEnum.Undefined)
      {
        return false;
      }
      else
      {
        // Two options left...
        if (valveCSV.fileType == SavedValvesEnum.single)
        {
          // only multi-valve file formats are supported.
          Errortext = "Single valve CSV format not supported.";
          return false;
        }
        else if (valveCSV.fileType == SavedValvesEnum.multi)
        {
          WriteDumpFile_v2 dmpFile = new WriteDumpFile_v2(destfilepath, valveCSV.Devices_Available(), false);

          // open dump file for write...
          if (!dmpFile.open(ref Errortext))
          {
            return false;
          }

          // read CSV file to multiNVM object and multiDevWriteEnArr object
          {
            NVM_List[] file_Data;

            devices_avail = valveCSV.Devices_Available();
            file_Data = AllocMultiNVMArr();

            for (i = 0; i <= devices_avail.GetUpperBound(0); i++)
            {
              if (devices_avail[i])
              {
                file_Data[i] = NVM_List.Allocate(valveCSV.EEPROM_Format);
              }
            }
            
            multiDevWriteEnArr = AllocDevWriteEnArr();

            if (!valveCSV.readMulti(file_Data, ref multiDevWriteEnArr, ref Errortext, ref Warningtext, ref changed))
            {
              return false;
            }
            
            Globals.commit_NVM(file_Data, multiDevWriteEnArr, true, ref changed);
            if (!dmpFile.write(file_Data, multiDevWriteEnArr, ref Errortext))
            { return false; }
          }
        }
      }

      return true;
    }

    // first bytes of every dump file (layout in DumpFiles.cs)
    public const string DumpFile_Header = "QuaveVik Dump";

    public static Boolean readDumpFile_Header(System.IO.FileStream fh, ref string Errortext)
    {
      byte[] header = new byte[DumpFile_Header.Length];

      if ((fh.Read(header, 0, header.Length) != header.Length) || (Encoding.ASCII.GetString(header) != DumpFile_Header))
      {
        Errortext = String.Format("File \"{0}\" is not a dump file", fh.Name);
        return false;
      }
      return true;
    }

    // Puts back Last -> Next of the datums marked in writableArr (all of them if it is null);
    // finalize raises their Reverted event, changed is set if any value went back.
    public static unsafe void revert_NVM(NVM_List NVM, Boolean[] writableArr, Boolean finalize, ref Boolean changed)
    {
      for (int i = 0; i < NVM.NVM_Datum_Array.Length; i++)
      {
        if ((writableArr == null) || writableArr[i])
        {
          bool datum_changed = false;
          NVM.NVM_Datum_Array[i].Revert_postpone(&datum_changed);
          if (finalize)
          {
            NVM.NVM_Datum_Array[i].Revert_finalize(datum_changed);
          }
          changed |= datum_changed;
        }
      }
    }

    public static void revert_NVM(NVM_List[] multiNVM_Data, Boolean[][] multiWritableArr, Boolean finalize, ref Boolean changed)
    {
      for (int i = 0; i < multiNVM_Data.Length; i++)
      {
        if (multiNVM_Data[i] != null)
        {
          revert_NVM(multiNVM_Data[i], (multiWritableArr == null) ? null : multiWritableArr[i], finalize, ref changed);
        }
      }
    }

    public static NVM_List[] AllocMultiNVMArr()
    {
      return new NVM_List[14];
    }
    public static Boolean[][] AllocDevWriteEnArr()
    {
      return new Boolean[14][];
    }
    public static Datum_Convert_Interface[][] AllocMultiDevDatumArr()
    {
      return new Datum_Convert_Interface[14][];
    }
    public static Boolean check_array_bounds(Datum_Convert_Interface[] NVM_Data, ref string Errortext)
    {
      if ((NVM_Data == null) || (NVM_Data.GetLength(0) == 0))
      {
        Errortext = "check_array_bounds: NVM data array is empty";
        return false;
      }
      return true;
    }

    public static Boolean check_array_bounds(NVM_List[] multiNVM_Data, ref uint subarray_length, byte[] map_device_ID_to_section, ref string Errortext)
    {

      if ((map_device_ID_to_section == null) || map_device_ID_to_section.Length == 0)
      {
        Errortext = "check_array_bounds: NVM data subarrays are empty (1)";
        return false;
      }
      if (map_device_ID_to_section.Length > 14)
      {
        Errortext = "check_array_bounds: NVM data subarrays are too large (2)";
        return false;
      }
      bool[] devices_available = null;
      if (!Globals.IDs_to_devices_available(map_device_ID_to_section, ref devices_available, ref Errortext))
      {
        // errortext set in function
        return false;
      }
      return check_array_bounds(multiNVM_Data, ref subarray_length, devices_available, ref Errortext);
    }

    public static Boolean check_array_bounds(NVM_List[] multiNVM_Data, ref uint subarray_length, Boolean[] map_device_available, ref string Errortext)
    {
      byte devcount;
      NVM_List NVM;
      int availnum;
      StringBuilder sbErrors = new StringBuilder();        
        
      if ((multiNVM_Data == null) || multiNVM_Data.Length == 0)
      {
        Errortext = "check_array_bounds: NVM data subarrays are empty (3)";
        return false;
      }
      if (map_device_available == null)
      {
        Errortext = "check_array_bounds: NVM data subarrays are empty (4)";
        return false;
      }
      availnum = map_device_available.Length;
      switch (availnum)
      {        
        case 0:
          Errortext = "check_array_bounds: NVM data subarrays are empty (4)";
          return false;
        
        case 14:
          if (!allNVMversionsEqual(multiNVM_Data, map_device_available))
          {
            Errortext = "check_array_bounds: NVM data subarrays are not all the same type";
            return false;
          }
          
          subarray_length = 0;
          devcount = 0;
          do
          {
            if (map_device_available[devcount] == true)
            {
              NVM = multiNVM_Data[devcount];
              if (NVM == null)
              {
                sbErrors.AppendFormat("check_array_bounds: NVM data subarray at {0} is empty", devcount);
                Errortext = sbErrors.ToString();
                return false;
              }
              if (subarray_length == 0)
              {
                subarray_length = Convert.ToUInt32(NVM.NVM_Datum_Array.GetLength(0));
              }
            }
            devcount++;
          } while (devcount < 14);
          break;
        
        default:
          Errortext = "check_array_bounds: NVM data subarrays Not correct size (5)";
          return false;
      }
      
      return true;
    }

    public static Boolean check_array_bounds(Datum_Convert_Interface[][] multiNVM_Data, ref uint subarray_length, ref string Errortext)
    {
      byte devcount;
      Datum_Convert_Interface[] datums;

      if ((multiNVM_Data == null) || (multiNVM_Data.GetLength(0) != 14))
      {
        Errortext = "check_array_bounds: NVM data array is not the expected length";
        return false;
      }
      subarray_length = 0;
      devcount = 0;
      do
      {
        datums = multiNVM_Data[devcount];
        if (datums != null)
        {
          if (subarray_length == 0)
          {
            subarray_length = Convert.ToUInt32(datums.GetLength(0));
          }
          else if (subarray_length != datums.GetLength(0))
          {
            Errortext = "check_array_bounds: NVM data subarray is not the expected length";
            return false;
          }
        }
        devcount++;
      } while (devcount < 14);
      return true;
    }

    public static Boolean allNVMversionsEqual(NVM_List[] multiNVM_Data, Boolean[] devices_avail)
    {
      byte devicecount;
      Type nvmversion = null;
      Type listversion;
      
      devicecount = 0;
      do
      {
        if (devices_avail[devicecount] && (multiNVM_Data[devicecount] != null))
        {
          
          listversion = multiNVM_Data[devicecount].GetType();
          if (nvmversion == null)
          {
            nvmversion = listversion;
          }
          else if (nvmversion != listversion)
          {
            return false;
          }
        }
        devicecount++;
      } while (devicecount < 14);

      return true;
    }

    public static Boolean availDevEqual(Boolean[] availDev1, Boolean[] availDev2, ref String notInDev1, ref String notInDev2)
    {
      // to ensure that all the available devices in list1 are the same as the
      // available devices in list2.  This will compare over all 14 possible devices
      int i;
      StringBuilder sb2 = null;   // stores list of names "found in dev2 but not dev1"
      StringBuilder sb1 = null;   // stores list of names "found in dev1 but not dev2"
      Boolean diff = false;       // diff becomes true if a mismatch is found
      
      for (i = 0; i < 14; i++)
      {
        String notInDev1_1, notInDev2_1;

        if (availDev1[i] == false && availDev2[i] == true)
        {
          // found a device in second database that not in the first database
          diff = true;
          notInDev1_1 = Datatypes.ID_Name_Text((ID_types_e)((byte)i));
          if (sb2 == null)
          {
            sb2 = new StringBuilder();
            sb2.Append(notInDev1_1);
          }
          else
          {
            sb2.AppendFormat(", {0}", notInDev1_1);
          }
        }
        else if (availDev1[i] == true && availDev2[i] == false)
        {
          // found a device in first database that not in the second database
          diff = true;
          notInDev2_1 = Datatypes.ID_Name_Text((ID_types_e)((byte)i));
          if (sb1 == null)
          {
            sb1 = new StringBuilder();
            sb1.Append(notInDev2_1);
          }
          else
          {
            sb1.AppendFormat(", {0}", notInDev2_1);
          }
        }
      }
      if (diff)
      {
        if (sb2 != null)
        {
          notInDev1 = sb2.ToString();
        }
        if (sb1 != null)
        {
          notInDev2 = sb1.ToString();
        }
        return false;
      }
      return true;
    }
    
    public static Boolean file_vs_network(bool[] availFile, bool[] availNetwork, ref String errormessage)
    {
      StringBuilder sb;
      // notInFile is not null: then it says found on the network but not in the file.
      string notInFile = null;

      // notInNetwork is not null: then it says found in the file but not on the network.
      string notInNetwork = null;

      if (availDevEqual(availFile, availNetwork, ref notInFile, ref notInNetwork))
      {
        return true;
      }
      sb = new StringBuilder();
      if (notInNetwork != null)
      {
        sb.AppendFormat("The following devices were in the file but not found on the network: {0}", notInNetwork);
      }
      if (notInFile != null)
      {
        if (notInNetwork != null)
        {
          sb.AppendLine();
          sb.AppendLine();
        }
        sb.AppendFormat("The following devices are on the network but were not in the file: {0}", notInFile);
      }

      errormessage = sb.ToString();
      return false;
    }

    public static NVM_List[] mask_devices(NVM_List[] input, Boolean[] devices_avail)
    {
      ushort i;
      NVM_List[] ret;
      int length;
      
      length = input.Length;
      if (length != devices_avail.Length)
      {
        throw new System.ApplicationException("DumpRoutines::mask_devices(): Invalid array lengths");
      }

      ret = new NVM_List[length];

      for (i = 0; i < length; i++)
      {
        if (devices_avail[i])
        {
          NVM_List tmp = input[i];
          if (tmp != null)
          {
            ret[i] = tmp;
          } else
          {
            ret[i] = null;
          }
        } else
        {
          ret[i] = null;
        }
      }

      return ret;
    }

    public static Datum_Convert_Interface[][] mask_devices(Datum_Convert_Interface[][] input, Boolean[] devices_avail)
    {
      ushort i;
      Datum_Convert_Interface[][] ret;
      int length;

      length = input.Length;
      if (length != devices_avail.Length)
      {
        throw new System.ApplicationException("DumpRoutines::mask_devices(): Invalid array lengths");
      }

      ret = new Datum_Convert_Interface[length][];

      for (i = 0; i < length; i++)
      {
        if (devices_avail[i])
        {
          Datum_Convert_Interface[] tmp = input[i];
          if (tmp != null)
          {
            ret[i] = tmp;
          }
          else
          {
            ret[i] = null;
          }
        }
        else
        {
          ret[i] = null;
        }
      }

      return ret;
    }
  }
}
