/*
 * Tests the dump file paths: a v1 dump written from NVM lists reads back the same committed
 * values, and a v1 dump turned into CSV, edited and turned into a v2 dump carries only the marked
 * fields. Damaged or foreign files are refused. Against a simulated valve network, the fields
 * uploaded from such a dump are read back by a second download. Helpers build per-valve lists,
 * mark CSV rows and compare lists of values.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using SellaLia;
using Xunit;

public class DumpTests
{
    static string TempFile(string extension) { return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + extension); }

    /// <summary>
    /// Fourteen found flags, one per device ID, with the given IDs set.
    /// </summary>
    static bool[] Available(params int[] ids) { var found = new bool[14]; foreach (int id in ids) found[id] = true; return found; }

    // NVM lists of the given valves, every datum holding a committed value that differs per valve
    static NVM_List[] Valves(params int[] ids)
    {
        var lists = DumpRoutines.AllocMultiNVMArr();
        foreach (int id in ids)
        {
            lists[id] = NVM_List.Allocate(2);
            // Byte i of valve id's image is the letter 'A' + (i + id) mod 26, so valve 3 starts
            // "DEF" and valve 5 starts "FGH", and the same datum reads differently on each valve.
            byte[] image = Enumerable.Range(0, 256).Select(i => (byte)('A' + (i + id) % 26)).ToArray();
            // Commit moves each value into Last_Value, which the comparisons below read.
            foreach (var datum in lists[id].NVM_Datum_Array) { datum.FromBytes(image, datum.Address); datum.Commit(); }
        }
        return lists;
    }

    static string[] Values(NVM_List list, Datum_Value_Enum which) { return list.NVM_Datum_Array.Select(d => d.ToString(which)).ToArray(); }

    static void WriteV1(string path, NVM_List[] lists, bool[] found)
    {
        string error = "";
        var file = new WriteDumpFile_v1(path, found);
        // write runs only if open succeeded; either failure leaves its message in error for the
        // assertion.
        Assert.True(file.open(ref error) && file.write(lists, ref error), error);
    }

    [Fact]
    public void V1_dump_reads_back_the_same_values()
    {
        string path = TempFile(".dmp"), error = "";
        var saved = Valves(3, 5);
        WriteV1(path, saved, Available(3, 5));

        uint version = 0;
        bool changed = false;
        var file = (ReadDumpFile_v1Class)ReadDumpFileClass.openDumpFile(path, ref version, ref error);
        Assert.Equal(1u, version);
        Assert.Equal(Available(3, 5), file.Devices_Available);
        var read = DumpRoutines.AllocMultiNVMArr();
        // The read lists are allocated in the file's own EEPROM format before read fills them.
        read[3] = NVM_List.Allocate(file.EEPROM_Format);
        read[5] = NVM_List.Allocate(file.EEPROM_Format);
        Assert.True(file.read(read, ref error, ref changed), error);
        // commit_NVM moves the read values into Last_Value and sets changed, which the test
        // checks.
        Globals.commit_NVM(read, true, ref changed);

        Assert.True(changed);
        Assert.Equal(Values(saved[3], Datum_Value_Enum.Last_Value), Values(read[3], Datum_Value_Enum.Last_Value));
        Assert.Equal(Values(saved[5], Datum_Value_Enum.Last_Value), Values(read[5], Datum_Value_Enum.Last_Value));
    }

    // Marks "Angle Direction" (set to 0) and "Dump Spd Limit" (set to 20) of the first valve and "Dump Spd Limit" of the second for writing.
    static void MarkRows(string csv)
    {
        var lines = File.ReadAllLines(csv).Select(line => line.Split(',')).ToArray();
        // Row 2 is the header, and its even columns are Name, Write, Write. So each valve takes a
        // value column followed by its Write column: columns 1 and 2 for the first valve, 3 and 4
        // for the second.
        Assert.Equal(new[] { "Name", "Write", "Write" }, lines[2].Where((column, i) => i % 2 == 0));
        // Single requires each name to occur on exactly one row.
        string[] direction = lines.Single(c => c[0] == "Angle Direction"), limit = lines.Single(c => c[0] == "Dump Spd Limit");
        direction[1] = "0";
        direction[2] = "y";
        limit[1] = "20";
        limit[2] = "y";
        limit[3] = "20";
        limit[4] = "y";
        File.WriteAllLines(csv, lines.Select(c => string.Join(",", c)));
    }

    // indices of the datums whose value differs between two lists of values
    static int[] Differences(string[] before, string[] after) { return Enumerable.Range(0, before.Length).Where(i => before[i] != after[i]).ToArray(); }

    // found valves -> v1 dump -> CSV, rows marked by MarkRows -> v2 dump, whose path it returns
    static string MarkedV2Dump(NVM_List[] lists, bool[] found)
    {
        string dump = TempFile(".dmp"), csv = TempFile(".csv"), dump2 = TempFile(".dmp"), error = "", warning = "";
        bool changed = false;
        WriteV1(dump, lists, found);
        Assert.True(DumpRoutines.ConvertDMPtoCSV(dump, csv, ref error, ref changed), error);
        MarkRows(csv);
        Assert.True(DumpRoutines.ConvertCSVtoDMP(csv, dump2, ref error, ref warning, ref changed), error);
        return dump2;
    }

    [Fact]
    public void Dump_to_CSV_and_back_gives_a_v2_dump_of_the_marked_rows()
    {
        string error = "";
        bool changed = false;
        uint version = 0;
        var file = (ReadDumpFile_v2Class)ReadDumpFileClass.openDumpFile(MarkedV2Dump(Valves(3, 5), Available(3, 5)), ref version, ref error);
        Assert.Equal(2u, version);
        var live = Valves(3, 5);
        var before = Values(live[3], Datum_Value_Enum.Next_Value);
        var writeEnabled = DumpRoutines.AllocDevWriteEnArr();
        // read puts the marked values into live and sets writeEnabled per valve; live starts equal
        // to the saved lists, so only marked fields can differ.
        Assert.True(file.read(live, ref writeEnabled, ref error, ref changed), error);

        ushort limit = 0, direction = 0;
        live[5].Find("Dump Spd Limit", ref limit);
        live[3].Find("Angle Direction", ref direction);
        // Valve 5, the second column pair, has only Dump Spd Limit marked, while valve 3 has both.
        // Since Where yields ascending indices, the expected order also requires Dump Spd Limit to
        // come before Angle Direction in the list.
        Assert.Equal(new[] { (int)limit }, Enumerable.Range(0, writeEnabled[5].Length).Where(i => writeEnabled[5][i]));
        Assert.Equal(new[] { (int)limit, (int)direction }, Enumerable.Range(0, writeEnabled[3].Length).Where(i => writeEnabled[3][i]));
        // Only these two Next_Values changed on valve 3: the edited cells became 0 and 20, while
        // every other field kept its letters.
        Assert.Equal(new[] { (int)limit, (int)direction }, Differences(before, Values(live[3], Datum_Value_Enum.Next_Value)));
        Assert.Equal("0", live[3].NVM_Datum_Array[direction].ToString(Datum_Value_Enum.Next_Value));
        Assert.Equal("20", live[5].NVM_Datum_Array[limit].ToString(Datum_Value_Enum.Next_Value));

        // the plain writer's CSV has the Write column that the reader asks for
        string plain = TempFile(".csv");
        var writer = new WriteMultiPlainCSV(plain, Available(3, 5));
        Assert.True(writer.open(ref error) && writer.write(live, ref error), error);
        Assert.True(new ReadCSV(plain).open(ref error), error);
    }

    static NVM_List[] Download(COM_485_Class com_485, bool[] found)
    {
        var lists = DumpRoutines.AllocMultiNVMArr();
        // Only found valves get a list, all of them in format 2.
        for (int id = 0; id < 14; id++)
            if (found[id]) lists[id] = NVM_List.Allocate(2);
        var done = new TaskCompletionSource<DownloadValvesClass>();
        string error = "";
        Assert.True(new DownloadValvesClass(com_485, found, download => done.SetResult(download)).start(lists, ref error), error);
        // The callback completes the task; after the 20 s wait, an empty ErrorMessage shows that
        // the download went through.
        Assert.True(done.Task.Wait(20000), "download not finished");
        Assert.Equal("", done.Task.Result.ErrorMessage);
        return lists;
    }

    [Fact]
    public void Upload_writes_the_marked_fields_into_the_valves_and_the_download_reads_them_back()
    {
        string pc_port = "/tmp/DumpTests_" + Guid.NewGuid().ToString("N"), error = "";
        // Valve_Network is disposed at the end of the using block, after the finally has disposed
        // com_485.
        using (new Valve_Network(pc_port, "10 12"))
        {
            COM_Resource com = new COM_Resource();
            Assert.True(com.OpenComPort(pc_port, ref error), error);
            COM_485_Class com_485 = new COM_485_Class(com);
            com_485.Start();
            try
            {
                var pinged = new TaskCompletionSource<Finished_Reason_Enum>();
                var ping = new TX_Sched_Item_Ping_Class();
                new TXSI_Watcher_Class(ping).Finished += (item, reason) => pinged.TrySetResult(reason);
                com_485.TX_Scheduler.Schedule_Item(ping);
                Assert.True(pinged.Task.Wait(10000), "ping not finished");
                // The ping fills All_Devices_Found; the network was given "10 12", and no other
                // valve may be reported.
                bool[] found = com.All_Devices_Found;
                Assert.Equal(Available(10, 12), found);
                NVM_List[] valves = Download(com_485, found);
                string[] before10 = Values(valves[10], Datum_Value_Enum.Last_Value), before12 = Values(valves[12], Datum_Value_Enum.Last_Value);

                // as Tools > Upload to Valves does
                uint version = 0;
                bool changed = false;
                // The marked dump is built from the downloaded lists. Valve 10 is therefore the
                // first CSV column pair (Angle Direction and Dump Spd Limit), and valve 12 is the
                // second (Dump Spd Limit only).
                var file = (ReadDumpFile_v2Class)ReadDumpFileClass.openDumpFile(MarkedV2Dump(valves, found), ref version, ref error);
                // file_vs_network succeeds here because the file names the same valves that the
                // ping found.
                Assert.True(DumpRoutines.file_vs_network(file.Devices_Available, found, ref error), error);
                var writeEnabled = DumpRoutines.AllocDevWriteEnArr();
                Assert.True(file.read(valves, ref writeEnabled, ref error, ref changed), error);
                // valve 10 takes two writes, valve 12 one: the callback comes when both are done
                var uploaded = new TaskCompletionSource<string>();
                Assert.True(new UploadValvesClass(com_485, found, upload => uploaded.SetResult(upload.Status[10] + " " + upload.Status[12] + upload.ErrorMessage)).start(valves, writeEnabled, ref error), error);
                Assert.True(uploaded.Task.Wait(20000), "upload not finished");
                Assert.Equal("Succeeded Succeeded", uploaded.Task.Result);
                // nothing marked for writing: refused at once, as no callback would come
                var nothing = DumpRoutines.AllocMultiDevDatumArr();
                var none = DumpRoutines.AllocDevWriteEnArr();
                nothing[10] = valves[10].NVM_Datum_Array;
                none[10] = new bool[nothing[10].Length];
                Assert.False(new UploadValvesClass(com_485, Available(10), upload => { }).start(nothing, none, ref error));
                Assert.Equal("Nothing to do.", error);

                NVM_List[] after = Download(com_485, found);
                ushort limit = 0, direction = 0;
                after[12].Find("Dump Spd Limit", ref limit);
                after[10].Find("Angle Direction", ref direction);
                // Read back from the valves, valve 10's Last_Values differ from before in exactly
                // the two marked fields and valve 12's in one, holding 0 and 20.
                Assert.Equal(new[] { (int)limit, (int)direction }, Differences(before10, Values(after[10], Datum_Value_Enum.Last_Value)));
                Assert.Equal(new[] { (int)limit }, Differences(before12, Values(after[12], Datum_Value_Enum.Last_Value)));
                Assert.Equal("0", after[10].NVM_Datum_Array[direction].ToString());
                Assert.Equal("20", after[12].NVM_Datum_Array[limit].ToString());
            }
            finally
            {
                com_485.Dispose();
            }
        }
    }

    [Fact]
    public void Damaged_dump_files_are_refused_with_their_message()
    {
        string path = TempFile(".dmp"), error = "";
        bool changed = false;
        uint version = 0;
        WriteV1(path, Valves(3), Available(3));
        byte[] bytes = File.ReadAllBytes(path);

        // Dropping the last byte still lets openDumpFile succeed; the damage is found only by
        // read.
        File.WriteAllBytes(path, bytes.Take(bytes.Length - 1).ToArray());
        var file = (ReadDumpFile_v1Class)ReadDumpFileClass.openDumpFile(path, ref version, ref error);
        Assert.False(file.read(Valves(3), ref error, ref changed));
        Assert.Contains("is damaged", error);

        // bytes still holds the whole file, and flipping its first byte makes openDumpFile return
        // null.
        bytes[0] ^= 0xFF;
        File.WriteAllBytes(path, bytes);
        Assert.Null(ReadDumpFileClass.openDumpFile(path, ref version, ref error));
        Assert.Contains("is not a dump file", error);
    }

    [Fact]
    public void V2_dump_for_valves_not_on_the_bus_is_refused()
    {
        string error = "";
        uint version = 0;
        var file = ReadDumpFileClass.openDumpFile(MarkedV2Dump(Valves(3, 5), Available(3, 5)), ref version, ref error);
        // The file names valves 3 and 5, but only 3 is on the network, so the error lists valve 5
        // by its display name.
        Assert.False(DumpRoutines.file_vs_network(file.Devices_Available, Available(3), ref error));
        Assert.Equal("The following devices were in the file but not found on the network: " + Datatypes.ID_Name_Text((ID_types_e)5), error);
    }
}
