/*
 * Reads and writes comma-separated files of NVM item values, for one device or for several, and
 * opens binary dump files. A ReadCSV is opened first: open reads the version information through
 * read_filever, takes the first line with two or more columns as the header, and picks a format.
 * readSingle or readMulti then passes each remaining line to a line parser. That parser sets datum
 * values from text and flags which items it wrote, and the NVM data is reverted if any line fails.
 * The writer classes write the version information and header on their first write call, then one
 * row per item, and close the writer when write ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SellaLia
{

    /// <summary>
    /// Line parser for multi-device value lines. Each row names one item and then gives a
    /// value/write pair for each section. Section i is routed to device
    /// theMap_device_ID_to_section[i], and the value goes into that device's NVM_List.
    /// </summary>
    public class multiplevCSV_LP : CSV_Line_Parser
    {      

        /// <summary>
        /// Indexed by device ID, not by section. Entries for devices the file does not cover may be
        /// null.
        /// </summary>
        protected NVM_List[] theNVM_Multi;
        /// <summary>
        /// For each device, one flag per datum, set once FromString has accepted a value for it.
        /// The flags serve both to detect duplicates and, through WrittenArr, to tell the caller
        /// which items the file wrote.
        /// </summary>
        protected bool[][] theWrittenArr_Multi;
		/// <summary>
		/// Element i is the device ID whose value sits in column 2i+1 and whose y/n flag sits in
		/// column 2i+2.
		/// </summary>
		protected byte[] theMap_device_ID_to_section;

        /// <summary>
        /// Stores one value into one device's datum, found by name. Unknown names and repeats of an
        /// already accepted item only add warnings. Conversion failures and invalid values add
        /// errors and clear parse_Ok, which makes the whole read fail.
        /// </summary>
        protected virtual void process_name_value(byte device_ID, string name, string value)
        {
            NVM_List theNVMList = theNVM_Multi[device_ID];
            bool[] theWrittenArr = theWrittenArr_Multi[device_ID];
            ushort found_id = 0;
            // On success, Find sets found_id to the item's index in NVM_Datum_Array. That index
            // also selects its flag in theWrittenArr.
            if (theNVMList.Find(name, ref found_id))
            {
                // Only an earlier value that FromString accepted counts as a duplicate. After a
                // failed attempt the flag stays false, so a later line for the same item is still
                // tried.
                if (theWrittenArr[found_id])
                    sbWarning.AppendFormat("Line #{0}: Skipping duplicate field \"{1}\"\n", line_number, name);
                else
                {
                    Datum_Convert_Interface theNVMDatum = theNVMList.NVM_Datum_Array[found_id];

                    if (theNVMDatum.FromString(value))
                    {
                        // The flag is set before the validity check. An item holding a rejected
                        // value is therefore still reported as written, and the caller passes it
                        // to revert_NVM.
                        theWrittenArr[found_id] = true;
                        // FromString took the text, but IsNextValid being false means the
                        // resulting value is not acceptable. This is treated as an error, not a
                        // warning.
                        if (!theNVMDatum.IsNextValid)
                        {
                            parse_Ok = false;
                            sbError.AppendFormat("Line #{0}: Invalid value for item \"{1}.\"  Value is \"{2}\". Description: {3}\n",
                                line_number,
                                name,
                                value,
                                theNVMDatum.Last_Error_Message);

                        }
                        
                    }
                    else
                    {
                        parse_Ok = false;
                        sbError.AppendFormat("Line #{0}: Error in setting item \"{1}.\" Value is \"{2}\". Description: {3}\n",
                            line_number,
                            name,
                            value,
                            theNVMDatum.Last_Error_Message);
                    }
                }

            }
            else
            {
                // An unknown name is only a warning. The rest of the file is still applied and the
                // read can still succeed.
                sbWarning.AppendFormat("Line #{0}: field \"{1}\" not found in NVM list\n", line_number, name);
            }
        }

        /// <summary>
        /// Returns the parser's own array, not a copy. Callers read the flags from it after all
        /// lines have been processed.
        /// </summary>
        public bool[][] WrittenArr
        {
            get {
                return theWrittenArr_Multi;
                }
        }

		/// <summary>
		/// Sizes each device's flag array to that device's NVM_Datum_Array length, so every
		/// found_id from Find has a flag. Devices with a null list keep whatever AllocDevWriteEnArr
		/// put in their slot. The loop needs that array to have at least as many entries as
		/// NVM_Multi.
		/// </summary>
		public multiplevCSV_LP(NVM_List[] NVM_Multi, byte[] map_device_ID_to_section)
		{
            theNVM_Multi = NVM_Multi;
            theWrittenArr_Multi = DumpRoutines.AllocDevWriteEnArr();
            theMap_device_ID_to_section = map_device_ID_to_section;

			for (int i=0;i<NVM_Multi.GetLength(0);i++)
			{
				NVM_List theNVMList = NVM_Multi[i];
				if (theNVMList != null)
				{
					theWrittenArr_Multi[i] = new bool[theNVMList.NVM_Datum_Array.GetLength(0)];
				}
			}
		}
		


        /// <summary>
        /// Handles one split line. Example with map {3, 5}: at least 5 columns are needed. For
        /// "Gain, 10, y, 12, n", i=0 gives vIndex 2, so column 2 is "y" and device 3 receives "10".
        /// i=1 gives vIndex 4, so column 4 is "n" and device 5 is left alone.
        /// </summary>
        public override void process_line(string[] columns) 
        {
            
            // Incremented before any check, so blank and skipped lines also advance the number
            // shown in messages.
            line_number++;           

            //enough items for a value line of a multi-valve file?
            //the format of a value line of a multi-device CSV file is:
            //a, b, c, d, e, ...
            //where a is the item name
            //b is the value for the first valve section
            //c is y/n (write the value or not) for the first valve section
            //d, e ... likewise for the following valve sections
            //any further columns are ignored
            if (columns.GetLength(0) >= theMap_device_ID_to_section.GetLength(0) * 2 + 1)
            {
                // When the map comes from check_multivalve_header it holds at most 14 distinct
                // IDs, so a byte counter is enough.
                for (byte i = 0; i < theMap_device_ID_to_section.GetLength(0); i++)
                {
                    byte section_index = (byte)(i + 1);
                    int vIndex = section_index * 2;
                    string write_string = columns[vIndex].Trim().ToLower();
                    // Only "y" or "n" are recognised, after trimming and lowercasing. Any other
                    // text adds a warning and skips that section only; the other sections of the
                    // line are still processed.
                    if (write_string == "y")
                    {
                        byte device_ID = theMap_device_ID_to_section[i];
                        process_name_value(device_ID, columns[0].Trim(), columns[vIndex - 1].Trim());
                    }
                    else if (write_string != "n")
                        sbWarning.AppendFormat("Line #{0}: Unrecognized text in column 3\n", line_number);
                }
            }
            else if ((columns.GetLength(0) == 1) && (columns[0].Trim() != ""))
            {
                // A line with one non-empty column is a comment. A line with one empty column (a
                // blank line) matches no branch and is ignored silently.
                sbWarning.AppendFormat("Line #{0}: Skipping comment \"{1}\"\n", line_number, columns[0].Trim());
            }
            else if ((columns.GetLength(0) >= 2) && (columns[0].Trim() != ""))
            {
                // The line has a name but fewer columns than the header's sections need, so none
                // of its values are applied. Lines whose first column is empty are dropped without
                // a warning.
                sbWarning.AppendFormat("Line #{0}: Unrecognized format, skipping\n", line_number);
            }
        }
    }


    /// <summary>
    /// Reader for files made by the CSV writer classes below. Call open first: it consumes the
    /// version information and the header, and leaves the reader at the first data line. Then call
    /// readSingle or readMulti, as fileType indicates; each of them consumes the rest of the file
    /// and closes the reader.
    /// </summary>
    public class ReadCSV : CSV_Class
    {

        protected System.Text.RegularExpressions.Regex firstLineRegex;
        /// <summary>
        /// Matches a header cell made of "ID", in any case, and one or two digits, with optional
        /// spaces around and between them. For example, " id 12 " captures "12" in group 1.
        /// </summary>
        protected System.Text.RegularExpressions.Regex multivalve_header_regex;
        /// <summary>
        /// Opened by open. It is closed by open's failure paths or by readSingle/readMulti.
        /// </summary>
        protected System.IO.StreamReader reader;
        /// <summary>
        /// ReadCSV's own count of lines read in open. It is not passed to the line parsers, which
        /// count lines themselves.
        /// </summary>
        protected uint line_number;

        /// <summary>
        /// Fourteen flags indexed by device ID, true for each ID named in a version 2 header. Null
        /// until such a header has been accepted.
        /// </summary>
        protected bool[] availMultiDevice;
        /// <summary>
        /// Device IDs in the order their column pairs appear in the header. multiplevCSV_LP uses it
        /// to route each section.
        /// </summary>
        protected byte[] map_device_ID_to_section;

        public ReadCSV(string _filepath) : base(_filepath)
        {
            //a multi-valve header column is "ID x", x being the valve ID
            multivalve_header_regex = new System.Text.RegularExpressions.Regex("^\\s*ID\\s*(\\d{1,2})\\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

		/// <summary>
		/// Checks a version 2 header of the form Name, then "ID x","Write" pairs. The odd column
		/// count of at least 3 guarantees that each ID column, at an odd index, has its Write
		/// column at the next index. Example: "Name,ID 2,Write,ID 5,Write" gives map {2,5} and sets
		/// availMultiDevice[2] and [5]. Errortext is written only on failure.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		protected bool check_multivalve_header(string[] columns, ref String Errortext)
        {
			if ((columns.GetLength(0) >= 3) && (columns.GetLength(0) % 2 == 1))
			{
				int cIndex;
				List<byte> availDevice = new List<byte>();
				byte device_ID;
				System.Text.StringBuilder sb = new System.Text.StringBuilder();
				//from the 2nd column on, each valve has an ID column and a Write column
				cIndex = 1;
                while (cIndex < columns.GetLength(0))
                {
					System.Text.RegularExpressions.Match theMatch = this.multivalve_header_regex.Match(columns[cIndex]);
					//check that IDx is present with correct format,
					//where x is the positive integer of the valve ID
					bool column_ok = theMatch.Success;
					if (column_ok)
					{
						cIndex++;

						//check that the next header is
						//Write
						column_ok = (columns[cIndex].Trim().ToLower() == "write");
					}

					if (!column_ok)
					{
						// cIndex is the failing column: the ID column if the regex failed, or the
						// column after it if "Write" was missing.
						sb.AppendFormat("Multivalve header column {0} is invalid", cIndex);
						Errortext = sb.ToString();
						return false;
					}

                    //the ID is potentially useful to us here
                    device_ID = Convert.ToByte(theMatch.Groups[1].Value);
                    // The regex allows up to 99, which Convert.ToByte always accepts. Only IDs 0
                    // to 13 are kept, and a repeated ID is kept once; such columns still pass
                    // validation.
                    if (device_ID <= 13)
                        if (availDevice.IndexOf(device_ID) == -1)
                            availDevice.Add(device_ID);

					cIndex++;

                }
				// Sized for IDs 0 to 13, matching the bound above.
				availMultiDevice = new bool[14];
                foreach (byte i in availDevice)
                    availMultiDevice[i] = true;
                map_device_ID_to_section = availDevice.ToArray();
                
                return true;
			}

			//didn't have the right number of fields in the first line
			Errortext = "Multivalve header count invalid";
			return false;
        }

        /// <summary>
        /// Groups the four CSV formats into single-device and multi-device files. Undefined, or any
        /// other value, gives Undefined.
        /// </summary>
        public SavedValvesEnum fileType
        {
            get
            {
                switch (theCSVformat)
                {
                    case CSVformatEnum.Undefined:
                        return SavedValvesEnum.Undefined;
                    case CSVformatEnum.plain:
                    case CSVformatEnum.write_column:
                        return SavedValvesEnum.single;
                    case CSVformatEnum.multi_plain:
                    case CSVformatEnum.multi_write_column:
                        return SavedValvesEnum.multi;
                    default:
                        return SavedValvesEnum.Undefined;
                }
            }
        }

        /// <summary>
        /// The EEPROM version read by read_filever during open. open has already limited it to 1 or
        /// 2.
        /// </summary>
        public ushort EEPROM_Format
        {
            get
            {
                return EEPROMversion;
            }
        }

		/// <summary>
		/// Opens the file and identifies its format, without reading any data lines. On every
		/// failure it sets theCSVformat to Undefined, closes the reader when it was opened, and
		/// returns false. On success the reader stays open for readSingle/readMulti.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public override bool open(ref String Errortext)
        {

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            
			try
			{
				// The false argument turns off detecting the encoding from byte order marks.
				reader = new System.IO.StreamReader(filepath, false);
			}
			catch (System.IO.IOException ioEx)
			{
				sb.AppendFormat("Cannot open file \"{0}\" for reading.  Exception: {1}", this.filepath, ioEx.Message);
				Errortext = sb.ToString();
				this.theCSVformat = CSVformatEnum.Undefined;
				return false;
			}
			catch (Exception ex)
			{
				sb.AppendFormat("Cannot open file \"{0}\" for reading.  Exception: {1}", this.filepath, ex.ToString());
				Errortext = sb.ToString();
				this.theCSVformat = CSVformatEnum.Undefined;
                return false;
			}


			if (!this.read_filever(this.reader))
			{
				sb.AppendFormat("File \"{0}\": could not identify file version (1)", filepath);
				Errortext = sb.ToString();
				this.theCSVformat = CSVformatEnum.Undefined;
				this.reader.Close();
				return false;
			}

            // Only EEPROM versions 1 and 2 are accepted. 0 and anything above 2 are rejected.
            if ((this.EEPROMversion == 0) || (this.EEPROMversion > 2))
            {
                sb.AppendFormat("File \"{0}\": could not identify file version (2)", filepath);
                Errortext = sb.ToString();
                this.theCSVformat = CSVformatEnum.Undefined;
                this.reader.Close();
                return false;
            }

            //we're going to skip empty lines.
            //the first non-empty is the format check
            this.line_number++;
            string[] columns = null;
            bool header_found = false;
            while (!header_found)
            {
                string line = this.reader.ReadLine();
                if (line == null)
                    break;
                
                this.line_number++;
                columns = line.Split(',');

                // Lines with fewer than two columns are skipped, whether they are blank or
                // comma-free, such as a WriteMultiPlainCSV comment line. The first line with a
                // comma becomes the header.
                header_found = (columns.GetLength(0) >= 2);
            }

            if (!header_found)
            {
                //no header line found - this is an empty file
                sb.AppendFormat("File \"{0}\" is empty", filepath);
                Errortext = sb.ToString();
                this.theCSVformat = CSVformatEnum.Undefined;
                this.reader.Close();
                return false;
            }

            // The file version from the version information decides how the header is read:
            // version 1 for single-device files, version 2 for multi-device files.
            switch (this.FileVersion)
            {
                case 1:
                    // "Name, Value" (the WriteSinglePlainCSV header) gives plain, and
                    // "Name,Value,Write" gives write_column. Any other column count or wording
                    // fails.
                    if (columns[0].Trim().ToLower() == "name" && columns[1].Trim().ToLower() == "value")
                    {
                        if (columns.GetLength(0) == 2)
                        {
                            this.theCSVformat = CSVformatEnum.plain;
                            return true;
                        }
                        else if (columns.GetLength(0) == 3)
                        {
                            if (columns[2].Trim().ToLower() == "write")
                            {
                                this.theCSVformat = CSVformatEnum.write_column;
                                return true;
                            }
                        }
                    }

                    sb.AppendFormat("File \"{0}\": format not recognized, {1}", filepath, Errortext);
                    Errortext = sb.ToString();
                    this.theCSVformat = CSVformatEnum.Undefined;
                    this.reader.Close();
                    return false;

                case 2:
                    // Every accepted version 2 header gives multi_write_column. Files from
                    // WriteMultiPlainCSV therefore also read in this format, because their rows
                    // carry "y" flags.
                    if ((columns[0].Trim().ToLower() == "name") && (check_multivalve_header(columns, ref Errortext)))
                    {
                        this.theCSVformat = CSVformatEnum.multi_write_column;
                        return true;
                    }
                    else
                    {
                        sb.AppendFormat("File \"{0}\": could not identify file version (3)", filepath);
                        Errortext = sb.ToString();
                        this.theCSVformat = CSVformatEnum.Undefined;
                        this.reader.Close();
                        return false;
                    }
                default:
                    sb.AppendFormat("File \"{0}\": could not identify file version (3)", filepath);
                    Errortext = sb.ToString();
                    this.theCSVformat = CSVformatEnum.Undefined;
                    this.reader.Close();
                    return false;
            }
            

        }
		
        

        /// <summary>
        /// Returns the live array, which is null unless a version 2 header was accepted by open.
        /// </summary>
        public bool[] Devices_Available()
        {
            return availMultiDevice;
		}

		/// <summary>
		/// Wraps the flag-returning readSingle. It returns the datums the file wrote, in
		/// NVM_Datum_Array order. It returns null if the read failed, in which case the other
		/// overload has already asked revert_NVM to restore them.
		/// </summary>
		public Datum_Convert_Interface[] readSingle(NVM_List NVM, ref string Errortext, ref string Warningtext, ref bool changed)
        {
			Datum_Convert_Interface[] writeEnArr = null;
            bool[] writeEnableArr;
            writeEnableArr = null;

            List<Datum_Convert_Interface> writableDatum = new List<Datum_Convert_Interface>();

            if (readSingle(NVM, ref writeEnableArr, ref Errortext, ref Warningtext, ref changed))
            {
                // writeEnableArr is the parser's WrittenArr, one flag per entry of
                // NVM.NVM_Datum_Array.
                for (int i = 0; i <= writeEnableArr.GetUpperBound(0); i++)
                {
                    if (writeEnableArr[i])
                    {
                        writableDatum.Add(NVM.NVM_Datum_Array[i]);
                    }
                }
                writeEnArr = writableDatum.ToArray();

                return writeEnArr;
            }
            else
            {
                //there's something wrong with the file
                return null;
            }
			
        }

		/// <summary>
		/// Parses the data lines of a single-device file into NVM. The parser class is chosen by
		/// the format open detected. The reader is closed on every path. On failure, the items
		/// flagged as written are passed to revert_NVM, and false is returned with the collected
		/// error and warning texts.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public bool readSingle(NVM_List NVM, ref bool[] writableArr, ref String Errortext, ref String Warningtext, ref bool changed)
        {
            bool reverted;
			singlevCSV_LP theLP;
            switch (theCSVformat)
            {

                case CSVformatEnum.plain:
                    theLP = new singlevCSV_LP(NVM);
                    break;
                case CSVformatEnum.write_column:
                    theLP = new singlevWritecCSV_LP(NVM);
                    break;
                default:
                    // Multi-device or undefined formats return false without setting Errortext.
                    this.reader.Close();
                    return false;

            }
            try
            {
                while (!this.reader.EndOfStream)
                {
                    // Lines are split on every comma with no quote handling, so a name or value
                    // containing a comma shifts the columns after it.
                    string theLine = this.reader.ReadLine();
                    char[] theSplitter = { ',' };
                    string[] theColumns = theLine.Split(theSplitter);

                    theLP.process_line(theColumns);
                }
            }
            catch (System.Exception theException)
            {
                // An exception stops processing at the current line. Lines already applied stay
                // flagged, so the revert below covers them.
                theLP.sbError.AppendFormat("\tException occurred processing file \"{0}\" Line #{1}: {2}\n", this.filepath, theLP.LineNumber, theException.ToString());
                theLP.parseOk = false;
            }
            this.reader.Close();
            Warningtext = theLP.sbWarning.ToString();
            Errortext = theLP.sbError.ToString();
            // The flags are handed out even on failure, so the caller can see which items the file
            // touched before the error.
            writableArr = theLP.WrittenArr;
            if (theLP.parseOk)
                return true;

            //we had an error with at least one field - revert to the original values
            reverted = false;
            DumpRoutines.revert_NVM(NVM, writableArr, false, ref reverted);
            return false;

        }

		/// <summary>
		/// Wraps the flag-returning readMulti. The lists are first passed through
		/// DumpRoutines.mask_devices with the header's device flags. On success it returns, for
		/// each device, the datums the file wrote, taken from the lists as given. A device whose
		/// flag row is null gets a null entry. The method returns null if the read failed.
		/// </summary>
		public Datum_Convert_Interface[][] readMulti(NVM_List[] multiNVM_Data, ref string Errortext, ref string Warningtext, ref bool changed)
		{
			bool[][] tempWritableArr = null;

			// This array is replaced through the ref argument by the parser's WrittenArr when
			// parsing runs. It is used only if the read succeeds.
			tempWritableArr = DumpRoutines.AllocDevWriteEnArr();

			if (readMulti(DumpRoutines.mask_devices(multiNVM_Data,availMultiDevice), ref tempWritableArr, ref Errortext, ref Warningtext, ref changed))
			{
				Datum_Convert_Interface[][] Datum_arr = DumpRoutines.AllocMultiDevDatumArr();
                for (int theDevice = 0; theDevice <= tempWritableArr.GetUpperBound(0); theDevice++)
                {
                    if (tempWritableArr[theDevice] != null)
                    {
                        List<Datum_Convert_Interface> writable = new List<Datum_Convert_Interface>();
                        for (int theDatum = 0; theDatum <= tempWritableArr[theDevice].GetUpperBound(0); theDatum++)
                        {
                            if (tempWritableArr[theDevice][theDatum])
                            {
                                writable.Add(multiNVM_Data[theDevice].NVM_Datum_Array[theDatum]);
                            }
                        }
                        Datum_arr[theDevice] = writable.ToArray();
                    }
                    else
                    {
                        Datum_arr[theDevice] = null;
                    }
                }
                return Datum_arr;
			}
			return null;
		}

		/// <summary>
		/// Parses the data lines of a multi-device file. DumpRoutines.check_array_bounds checks the
		/// lists against the header's device map before anything is read. Only the
		/// multi_write_column format is parsed. The reader is closed on every path, and on failure
		/// the written items of every device are passed to revert_NVM.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public bool readMulti(NVM_List[] multiNVM_Data, ref bool[][] multiWritableArr, ref String Errortext, ref String Warningtext, ref bool changed)
        {
            multiplevCSV_LP theLP;
			bool reverted;
			UInt32 subarray_length = 0;

			//allow some devices in multiNVM_data to be null.
			if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, map_device_ID_to_section, ref Errortext))
			{
				this.reader.Close();
				return false;
			}

            if (this.theCSVformat == CSVformatEnum.multi_write_column)
            {
                theLP = new multiplevCSV_LP(multiNVM_Data, map_device_ID_to_section);
                try
                {
                    while (!this.reader.EndOfStream)
                    {
                        string theLine = this.reader.ReadLine();
                        char[] theSplitter = { ',' };
                        string[] theColumns = theLine.Split(theSplitter);

                        theLP.process_line(theColumns);
                    }
                }
                catch (System.Exception theException)
                {
                    theLP.sbError.AppendFormat("\tException occurred processing file \"{0}\" Line #{1}: {2}\n", this.filepath, theLP.LineNumber, theException.ToString());
                    theLP.parseOk = false;
                }
                this.reader.Close();
                Errortext = theLP.sbError.ToString();
                Warningtext = theLP.sbWarning.ToString();
                multiWritableArr = theLP.WrittenArr;
                if (theLP.parseOk)
                    return true;

                //we had an error with at least one field - revert to the original values

                reverted = false;
                DumpRoutines.revert_NVM(multiNVM_Data, multiWritableArr, false, ref reverted);

                return false;
            }
            else
            {
                this.reader.Close();
                return false;
            }

        }

    }

    public partial class WriteSinglePlainCSV : CSV_Class, IWriteSingle, IDisposable
    {
        /// <summary>
        /// Null until open succeeds, and set back to null whenever write or close closes it.
        /// </summary>
        protected System.IO.StreamWriter writer;

        public WriteSinglePlainCSV(string _filepath) : base(_filepath)
        {
        }

        /// <summary>
        /// ReadCSV trims each header cell, so the space after the comma does not matter.
        /// </summary>
        protected virtual void write_header_section()
        {
            writer.Write("Name, Value");
        }

        protected virtual void write_value_section(string value)
        {
            writer.Write(",");
            writer.Write(value);
        }

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		protected virtual bool write_header(ref String Errortext)
        {
            System.Text.StringBuilder sb;
            try
            {
                this.write_filever(this.writer);
                this.write_header_section();
                writer.WriteLine(); 
            }
            catch (System.Exception theException)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("Exception while writing header in file \"{0}\": {1}", this.filepath, theException.ToString());
                Errortext = sb.ToString();
                return false;
            }
            return true;
        }
        public virtual string FilePath
        {
            get 
            {
                return this.filepath;
            }
        }

        /// <summary>
        /// Closes without clearing the field. Dispose uses it.
        /// </summary>
        private void close_writer()
        {
            System.IO.StreamWriter theWriter = this.writer;
            if (theWriter != null)
            {
                theWriter.Close();
            }
        }
	
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public override bool open(ref String Errortext)
        {
            System.Text.StringBuilder sb;

            if (this.writer != null)
            {
                Errortext = "file already open";
                return false;
            }

            try
            {
                this.writer = new System.IO.StreamWriter(this.filepath);
                return true;
            }
            catch (Exception ex)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("Error opening file {0} - exception: {1}", this.filepath, ex.ToString());
                Errortext = sb.ToString();
                return false;
            }
        }
		

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool close(ref String Errortext)
        {
            System.Text.StringBuilder sb;
            if (this.writer == null)
                return true;

            try
            {
                this.writer.Close();
                this.writer = null;
                return true;
            }
            catch (Exception ex)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("Error closing file {0} - exception: {1}", this.filepath, ex.ToString());
                Errortext = sb.ToString();
                return false;
            }
        }
		

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool write (NVM_List NVM_Datum_List, ref String Errortext)
        {
            if (NVM_Datum_List == null)
            {
                Errortext = "WriteSinglePlainCSV: NVM_Datum_List empty";
                this.writer.Close();
                this.writer = null;
                return false;
            }

            if (this.theCSVformat == CSVformatEnum.Undefined)
            {
                this.theCSVformat = CSVformatEnum.plain;
				ushort _EEPROMversion = NVM_Datum_List.SupportedFormat;
				this.EEPROMversion = _EEPROMversion;
                this.FileVersion = 1;
                if (!this.write_header(ref Errortext))
                {
                    this.writer.Close();
                    this.writer = null;
                    return false;
                }
            }

            System.Text.StringBuilder sb;
            try
            {
                for (int i = 0; i < NVM_Datum_List.NVM_Datum_Array.GetLength(0); i++)
                {
                    this.writer.Write(NVM_Datum_List.NVM_Datum_Array[i].Name);
                    this.write_value_section(NVM_Datum_List.NVM_Datum_Array[i].ToString());

                    this.writer.WriteLine();
                }
            }
            catch (System.Exception theException)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("writeMultiWriteCol() - Error when writing to file \"{0}\" - Exception: {1}", this.filepath, theException.ToString());
                Errortext = sb.ToString();
                this.writer.Close();
                this.writer = null;
                return false;
            }
            this.writer.Close();
            this.writer = null;
            return true;
        }
		
		/// <summary>
		/// Standard dispose pattern: close the writer and skip finalization.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this); 
		}
		

		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				close_writer();
			}
		}
    }

    /// <summary>
    /// The single-device format with a Write column. Its header matches the version 1 write_column
    /// header ReadCSV.open accepts, and every row gets the flag "n".
    /// </summary>
    public class WriteSingleWriteColCSV : WriteSinglePlainCSV
    {
        protected override void write_header_section()
        {
            this.writer.Write("Name,Value,Write");
        }

        protected override void write_value_section(string value)
        {
            this.writer.Write(",");
            this.writer.Write(value);
            this.writer.Write(",n");
        }
        
        public WriteSingleWriteColCSV (string _filepath):base(_filepath)
        {
          
            return;
        }
    }


    public partial class WriteMultiPlainCSV : CSV_Class, IWriteMultiple, IDisposable
    {
        protected System.IO.StreamWriter writer;

        /// <summary>
        /// IDs of the available devices, ascending. They decide the value columns of each row; the
        /// first ID supplies item names and the EEPROM version.
        /// </summary>
        protected byte[] NVM_Data_array_i;
        /// <summary>
        /// Number of item rows, set by check_array_bounds on each write.
        /// </summary>
        protected uint subarray_length;
        /// <summary>
        /// Optional line written between the version information and the header. With commas
        /// removed it has one column, so ReadCSV.open skips it while looking for the header.
        /// </summary>
        protected string theComments;

        /// <summary>
        /// Collects the indexes of true flags. For example, {false, true, false, true} gives {1,
        /// 3}.
        /// </summary>
        public WriteMultiPlainCSV(string _filepath, bool[] map_device_available) : base(_filepath)
        {
            //the IDs of the available devices, in the order of their columns
            List<byte> availDevice = new List<byte>();
            for (byte i = 0; i < map_device_available.GetLength(0); i++)
                if (map_device_available[i])
                    availDevice.Add(i);
            this.NVM_Data_array_i = availDevice.ToArray();
        }

        /// <summary>
        /// Writes ",ID x,Write", which is exactly what check_multivalve_header expects for one
        /// column pair.
        /// </summary>
        protected virtual void write_header_section (byte device_id)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.AppendFormat(",ID {0},Write", device_id);
            writer.Write(sb.ToString());
        }

        /// <summary>
        /// Every value is marked "y", so a file read back in ReadCSV's multi_write_column format
        /// applies all its values.
        /// </summary>
        protected virtual void write_value_section(NVM_List[] nvmlist, uint device_id, uint index)
        {
            writer.Write(",");
            writer.Write(nvmlist[device_id].NVM_Datum_Array[index].ToString());
            writer.Write(",y");
        }

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		protected bool write_header(NVM_List[] multiNVM_Data, ref String Errortext)
        {
            System.Text.StringBuilder sb;
            try
            {
                this.write_filever(this.writer);
                if (this.theComments != null)
                {
                    writer.WriteLine(theComments);
                }
                writer.Write("Name");
                for (byte i = 0; i < 14; i++)
                {
                    if (multiNVM_Data[i] != null)
                    {
                        this.write_header_section(i);
                    }
                }
                writer.WriteLine();
            }
            catch (System.Exception theException)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("Exception while writing header in file \"{0}\": {1}", this.filepath, theException.ToString());
                Errortext = sb.ToString();
                return false;
            }
            return true;
        }
        public virtual string FilePath
        {
            get
            {
                return this.filepath;
            }
        }

       

        /// <summary>
        /// The setter replaces commas with spaces, so the comment line stays a single column when
        /// read.
        /// </summary>
        public string Comments
        {
            get
            {
                return this.theComments;  
            }
            set
            {
                this.theComments = value.Replace(",", " ");
            }
        }

        private void close_writer()
        {
            System.IO.StreamWriter theWriter = this.writer;
            if (theWriter != null)
            {
                theWriter.Close();
            }
        }

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public override bool open(ref String Errortext)
        {
            System.Text.StringBuilder sb;

            if (this.writer != null)
            {
                Errortext = "file already open";
                return false;
            }

			try
			{
				this.writer = new System.IO.StreamWriter(this.filepath);
			}
			catch (System.IO.IOException theException)
			{
				sb = new System.Text.StringBuilder();
				sb.AppendFormat("Cannot open file \"{0}\" for writing.  Exception: {1}", this.filepath, theException.Message);
				Errortext = sb.ToString();
				return false;
			}
			catch (System.Exception ex)
			{
				sb = new System.Text.StringBuilder();
				sb.AppendFormat("Error opening file {0} - exception: {1}", this.filepath, ex.ToString());
				Errortext = sb.ToString();
				return false;
			}
			return true;
		}
		

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool close(ref String Errortext)
        {
            System.Text.StringBuilder sb;
            if (this.writer == null)
                return true;

            try
            {
                this.writer.Close();
                this.writer = null;
            }
            catch (Exception ex)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("Error closing file {0} - exception: {1}", this.filepath, ex.ToString());
                Errortext = sb.ToString();
                return false;
            }
            return true;
        }
		

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool write(NVM_List[] multiNVM_Data, ref String Errortext)
        {
            if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, NVM_Data_array_i, ref Errortext))
            {
                this.writer.Close();
                this.writer = null;
                return false;
            }

            System.Text.StringBuilder sb;

            if (this.theCSVformat == CSVformatEnum.Undefined)
            {
                theCSVformat = CSVformatEnum.multi_plain;
				ushort _EEPROMversion = multiNVM_Data[NVM_Data_array_i[0]].SupportedFormat;
				EEPROMversion = _EEPROMversion;
                this.FileVersion = 2;
                if (!this.write_header(multiNVM_Data, ref Errortext))
                {
                    this.writer.Close();
                    this.writer = null;
                    return false;
                }
            }

            try
            {
                for (uint i = 0; i < subarray_length; i++)
                {
                    // Item names come from the first available device only. The other devices'
                    // datums at the same index are assumed to be the same items.
                    writer.Write(multiNVM_Data[NVM_Data_array_i[0]].NVM_Datum_Array[i].Name);

                    foreach (byte id in NVM_Data_array_i)
                    {
                        write_value_section(multiNVM_Data, id, i);
                    }
                    writer.WriteLine();
                }
            }
            catch (System.Exception theException)
            {
                sb = new System.Text.StringBuilder();
                sb.AppendFormat("writeMultiWriteCol() - Error when writing to file \"{0}\" - Exception: {1}", this.filepath, theException.ToString());
                Errortext = sb.ToString();
                this.writer.Close();
                this.writer = null;
                return false;
            }
            this.writer.Close();
            this.writer = null;
            return true;
        }
		
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this); 
		}
		

		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				close_writer();
			}
		}
    }


    /// <summary>
    /// Multi-device writer whose flag column comes from per-device, per-item flags. Without flags,
    /// every value is marked "n".
    /// </summary>
    public class WriteMultiWriteColCSV : WriteMultiPlainCSV
    {
        /// <summary>
        /// Indexed [device ID][item index]. Null means every row is written with "n".
        /// </summary>
        protected bool[][] WriteEnabled;
        protected override void write_header_section(byte device_id)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.AppendFormat(",ID {0},Write", device_id);
            writer.Write(sb.ToString());
        }
        /// <summary>
        /// Called through the base class's write loop, which passes the device ID and item index
        /// straight into WriteEnabled.
        /// </summary>
        protected override void write_value_section (NVM_List[] nvmlist, uint device_id, uint index)
        {
            writer.Write(",");
            writer.Write(nvmlist[device_id].NVM_Datum_Array[index].ToString());
            if (WriteEnabled == null)
            {
                writer.Write(",n");
            }
            else
            {
                if (WriteEnabled[device_id][index])
                {
                    writer.Write(",y");
                }
                else
                {
                    writer.Write(",n");
                }
            }
        }
        
        public WriteMultiWriteColCSV (string _filepath, bool [] map_device_available):base(_filepath, map_device_available)
        {
            this.WriteEnabled = null;
            return;
        }

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool write(NVM_List[] multiNVM_Data, bool[][] _writeEnabled, ref String Errortext)
        {
            if ((multiNVM_Data != null) && (_writeEnabled != null))
            {
                if (multiNVM_Data.GetLength(0) != _writeEnabled.GetLength(0))
                {
                    Errortext = "CSV_Class: illegal write enabled array length (2)";
                    this.writer.Close();
                    this.writer = null;
                    return false;

                }

                for (int i = 0; i < multiNVM_Data.GetLength(0); i++)
                {
                    if ((multiNVM_Data[i] != null && _writeEnabled[i] == null) || (multiNVM_Data[i] == null && _writeEnabled[i] != null))
                    {
                        Errortext = "CSV_Class: illegal write enabled array length (3)";
                        this.writer.Close();
                        this.writer = null;
                        return false;
                    }
                    else if (multiNVM_Data[i] != null && multiNVM_Data[i].NVM_Datum_Array.GetLength(0) != _writeEnabled[i].GetLength(0))
                    {
                        Errortext = "CSV_Class: illegal write enabled array length (4)";
                        this.writer.Close();
                        this.writer = null;
                        return false;

                    }

                }
                this.WriteEnabled = _writeEnabled;

                return base.write(multiNVM_Data, ref Errortext);
            }

            else
            {
                // Either array is null. Both are required in this overload.
                Errortext = "CSV_Class: illegal write enabled array length (1)";
                this.writer.Close();
                this.writer = null;
                return false;
            }
        }


		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public override bool write(NVM_List[] multiNVM_Data, ref String Errortext)
        {
            this.WriteEnabled = null;
            return base.write(multiNVM_Data, ref Errortext);
        }

    }


    /// <summary>
    /// Base for versioned binary dump file readers. openDumpFile reads the common header and picks
    /// the version class. Fields start empty and are filled by readInitial.
    /// </summary>
    public abstract class ReadDumpFileClass
    {
        public ReadDumpFileClass(string _filepath, byte _device_count)
        {
            this.filepath = _filepath;
            this.device_count = _device_count;
            this.date_time_code = null;
            this.the_EEPROM_format = 0;
            this.NVM_Data_array_i = null;
            this.availMultiDevice = null;
            this.sbErrors = new System.Text.StringBuilder();
            this.convert_Ok = true;
        }

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public abstract bool readInitial(System.IO.FileStream fh, ref String Errortext);
        
        protected string filepath;

        /// <summary>
        /// The low four bits of the version byte, so 0 to 15.
        /// </summary>
        protected byte device_count;
        protected string date_time_code;
        protected UInt16 the_EEPROM_format;
        protected byte[] NVM_Data_array_i;
        protected bool[] availMultiDevice;
        protected System.Text.StringBuilder sbErrors;

        /// <summary>
        /// Starts true. Exposed through convertOk.
        /// </summary>
        protected bool convert_Ok;
        public bool[] Devices_Available
        {
            get
            {
                return this.availMultiDevice;
            }
        }
        public ushort EEPROM_Format
        {
            get
            {
                return this.the_EEPROM_format;
            }
        }
        
        public string DateTimeCode
        {
            get 
            {
                return this.date_time_code;
            }
        }
        public bool convertOk
        {
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
			get
            {
                return this.convert_Ok;
            }
        }

        

		public abstract uint fileVersion
		{
			get;
		}

		/// <summary>
		/// Opens an existing file (FileMode.Open), checks its header with readDumpFile_Header, and
		/// reads one byte split into version and device count. For example, 0x23 gives version 2
		/// and 3 devices. It returns the matching reader after readInitial, or null with Errortext
		/// set. The stream is closed on every path after it opened.
		/// </summary>
		public static ReadDumpFileClass openDumpFile(string _filepath, ref uint fileversion, ref string Errortext)
        {
            System.IO.FileStream fh = null;

            try
            {
                fh = new System.IO.FileStream(_filepath, System.IO.FileMode.Open);
            }

            catch (System.IO.IOException ex)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                sb.AppendFormat("Cannot open file \"{0}\" for reading.  Exception: {1}", _filepath, ex.Message);
                Errortext = sb.ToString();
                return null;
            }

            catch (Exception ex)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                sb.AppendFormat("Problem reading file \"{0}\" exception: {1}", _filepath, ex.ToString());
                Errortext = sb.ToString();
                return null;
            }

            try
            {

                if (!DumpRoutines.readDumpFile_Header(fh, ref Errortext))
                {
                    fh.Close();
                    return null;
                }

                // At end of file ReadByte returns -1, which this cast turns into 0xFF. That gives
                // version 15 and the default branch.
                byte version_and_count = (byte)fh.ReadByte();
                uint fileversion_local = (uint)version_and_count >> 4;
                // Set before the switch, so the caller also learns an unsupported version number.
                fileversion = fileversion_local;
                byte device_count = (byte)(version_and_count & ((uint)0x0F));

                ReadDumpFile_v1Class f1 = null;
                ReadDumpFile_v2Class f2 = null;

                switch (fileversion_local)
                {
                    case 1:
                        f1 = new ReadDumpFile_v1Class(_filepath, device_count);
                        if (f1.readInitial(fh, ref Errortext))
                        {
                            fh.Close();
                            return f1;
                        }
                        else
                        {
                            fh.Close();
                            return null;
                        }
                    case 2:
                        f2 = new ReadDumpFile_v2Class(_filepath, device_count);
                        if (f2.readInitial(fh, ref Errortext))
                        {
                            fh.Close();
                            return f2;
                        }
                        else
                        {
                            fh.Close();
                            return null;
                        }
                    default:
                        {
                            System.Text.StringBuilder sb = new System.Text.StringBuilder();
                            sb.AppendFormat("Dump file \"{0}\" unexpected file format (7)", _filepath);
                            Errortext = sb.ToString();
                            fh.Close();
                            return null;
                        }
                }
            }
            catch (System.Exception ex)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                sb.AppendFormat("Problem reading file \"{0}\" exception: {1}", _filepath, ex.ToString());
                Errortext = sb.ToString();
                fh.Close();
                return null;
            }

        }
    }
}
