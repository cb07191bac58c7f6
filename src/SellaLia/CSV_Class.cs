/*
 * Reads and writes the version header line of the CSV files, and parses their data lines into an
 * NVM_List. CSV_Class holds the file and EEPROM versions that write_filever emits, as in
 * "v2,e300", and read_filever parses back. Line parsers receive each split line through
 * process_line, count lines, and collect messages in sbWarning and sbError. singlevCSV_LP fills
 * datums by name and flags in WrittenArr each datum that received a valid value;
 * singlevWritecCSV_LP applies only rows marked "y" in a third column.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;

namespace SellaLia
{
  public abstract class CSV_Class
  {
    protected UInt16 EEPROMversion;
    protected uint FileVersion;
    protected CSVformatEnum theCSVformat;
    protected String filepath;

    protected void set_filever(ushort _EEPROMversion, uint _FileVersion)
    {
      EEPROMversion = _EEPROMversion;
      FileVersion = _FileVersion;
    }

    protected void write_filever(StreamWriter fh)
    {
      StringBuilder sbFilever = new StringBuilder();
      sbFilever.AppendFormat("v{0},e{1}", FileVersion, EEPROMversion);
      fh.WriteLine(sbFilever.ToString());
    }

    protected Boolean read_filever(StreamReader fh)
    {
      // The file version takes one or two digits and the EEPROM version one to six; trailing
      // whitespace and commas are tolerated, so "v2,e300,," still matches.
      Regex Regexr = new Regex("^v(\\d{1,2}),e(\\d{1,6})[\\s,]*$");

      String FileLine = fh.ReadLine();
      String number;

      if (FileLine == null)
      {
        return false;
      }
      Match RegexMatch = Regexr.Match(FileLine);
      if (RegexMatch.Success == false)
      {
        return false;
      }

      // this stuff must have been validated by the regex...
      try
      {
        // Six digits can exceed UInt16: "e70000" matches the regex, but Convert.ToUInt16 throws
        // OverflowException and the catch returns false, by which point FileVersion has already
        // been overwritten.
        number = RegexMatch.Groups[1].Value;
        FileVersion = Convert.ToUInt32(number);
        number = RegexMatch.Groups[2].Value;
        EEPROMversion = Convert.ToUInt16(number);
      }
      catch (Exception)
      {
        return false;
      }
      return true;
    }

    public CSV_Class(string _filepath)
    {
      theCSVformat = CSVformatEnum.Undefined;
      filepath = _filepath;
    }

    public CSVformatEnum fileFormat { get { return theCSVformat; } }

    public abstract Boolean open(ref string Errortext);
  }

  public abstract class CSV_Line_Parser
  {
    protected uint line_number;
    protected Boolean parse_Ok;
    public StringBuilder sbWarning;
    public StringBuilder sbError;

    public abstract void process_line(String[] columns);

    public uint LineNumber { get { return line_number; } }
    public Boolean parseOk { get { return parse_Ok; } set { parse_Ok = value; } }

    public CSV_Line_Parser()
    {
      line_number = 0;
      parse_Ok = true;
      sbWarning = new StringBuilder();
      sbError = new StringBuilder();
    }
  }

  public class singlevCSV_LP : CSV_Line_Parser
  {
    protected NVM_List theNVM;
    /// <summary>
    /// One flag per datum, indexed like NVM_Datum_Array; it is set once a value converts and passes
    /// IsNextValid, and is then used to skip later lines with the same name.
    /// </summary>
    protected Boolean[] theWrittenArr;

    public Boolean[] WrittenArr { get { return theWrittenArr; } }

    public singlevCSV_LP(NVM_List NVM)
    {
      theNVM = NVM;
      theWrittenArr = new bool[NVM.NVM_Datum_Array.GetLength(0)];
    }

    public override void process_line(String[] columns)
    {
      line_number++;

      // Precondition: columns holds at least one element. Columns after the value are ignored; a
      // line whose only column is blank is skipped silently.
      if (columns.GetLength(0) >= 2)
      {
        process_name_value(columns[0].Trim(), columns[1].Trim());
      }
      else if (columns[0].Trim() != "")
      {
        sbWarning.AppendFormat("\tLine #{0}: Unrecognized format\n", line_number);
      }
    }

    protected virtual void process_name_value(String name, String value)
    {
      Datum_Convert_Interface Datum;
      ushort array_index = 0;

      // find it by name
      if (theNVM.Find(name, ref array_index))
      {
        // The first valid occurrence wins; a name whose earlier value failed conversion or
        // validation stays unflagged, so a later line can still supply it.
        if (theWrittenArr[array_index])
        {
          sbWarning.AppendFormat("\tLine #{0}: Skipping duplicate field \"{1}\"\n", line_number, name);
        }
        else
        {
          Datum = theNVM.NVM_Datum_Array[array_index];

          // FromString converts the text, then IsNextValid checks the converted value; either
          // failure clears parse_Ok and logs Last_Error_Message.
          if (Datum.FromString(value))
          {
            if (Datum.IsNextValid)
            {
              theWrittenArr[array_index] = true;
            }
            else
            {
              parse_Ok = false;
              sbError.AppendFormat("Line #{0}: Value for item \"{1}\" is invalid: {2}\n", line_number, name, Datum.Last_Error_Message);
            }
          }
          else
          {
            parse_Ok = false;
            sbError.AppendFormat("Line #{0}: Error in converting item \"{1}\": {2}\n", line_number, name, Datum.Last_Error_Message);
          }
        }
      }
      else
      {
        sbWarning.AppendFormat("\tLine #{0}: field not found in NVM list\n", line_number);
      }
    }
  }

  public class singlevWritecCSV_LP : singlevCSV_LP
  {
    
    public singlevWritecCSV_LP(NVM_List NVM) : base(NVM)
    { }

    public override void process_line(String[] columns)
    {
      line_number++;

      if (columns.GetLength(0) >= 3)
      {
        // The third column is compared case-insensitively: "Y" or "y" applies the row, and any
        // other value skips it with no message.
        if (columns[2].Trim().ToLower() == "y")
        {
          process_name_value(columns[0].Trim(), columns[1].Trim());
        }
      }
      else if (columns[0].Trim() != "")
      {
        // Short non-blank lines are logged to sbError here, yet parse_Ok is left unchanged.
        sbError.AppendFormat("\tLine #{0}: Unrecognized format\n", line_number);
      }
    }
    
  }
}
