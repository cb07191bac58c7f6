' Tests of the main window's jobs, run through its own handlers against the valve stand-in, and the
' helpers the window tests share: the stand-in fixture, a message pump and a dialog answerer.
Imports System.IO

''' <summary>
''' The valve stand-in (stubs/ValveNetwork) on a linked pty pair made by socat, as stubs/start-valves.sh
''' starts it, under fresh names so other test runs may do the same at once. Port, the program's side,
''' is a /dev/ttyUSB name, which the port dialog lists; without arguments nothing answers on it.
''' Dispose ends both and removes the links.
''' </summary>
Public Class Valve_Stand_In
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" form (32 hex digits, no dashes) keeps this link apart from those of other
    ''' runs. socat creates the link itself, and Dispose removes it.
    ''' </summary>
    Public ReadOnly Port As String = "/dev/ttyUSB_" & Guid.NewGuid().ToString("N")
    Private ReadOnly Valve_Side As String = Path.Combine(Path.GetTempPath(), "ttyQV_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Holds processes in the order they were started, and Dispose ends them in that same order.
    ''' </summary>
    Private ReadOnly Started As New List(Of Process)

    Public Sub New(Optional ByVal arguments As String = Nothing)
        Start("socat", "pty,raw,echo=0,link=" & Port & " pty,raw,echo=0,link=" & Valve_Side)
        Pump_Until(Function() File.Exists(Port) AndAlso File.Exists(Valve_Side))
        If IsNothing(arguments) Then Exit Sub
        ' Set from the output-reading thread and waited on here, so a WaitHandle is used rather
        ' than a plain flag.
        Dim ready As New Threading.ManualResetEvent(False)
        Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ValveNetwork.exe") & " " & Valve_Side & " " & arguments, Sub(sender, e) If e.Data IsNot Nothing AndAlso e.Data.EndsWith("ready") Then ready.Set())
        ' The assert fails if no "ready" line arrives within 20 000 ms.
        Assert.True(ready.WaitOne(20000), "The valve stand-in did not start")
    End Sub

    Private Sub Start(ByVal program As String, ByVal arguments As String, Optional ByVal output As DataReceivedEventHandler = Nothing)
        ' UseShellExecute must be False for output redirection. Output is redirected even when no
        ' handler is given, so that it can be drained.
        Dim started_process As New Process With {.StartInfo = New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        ' Attached before BeginOutputReadLine starts raising the event, so no line reaches the
        ' process without a handler.
        If IsNothing(output) = False Then AddHandler started_process.OutputDataReceived, output
        started_process.Start()
        ' Its output is read all along, so a full pipe never stops it.
        started_process.BeginOutputReadLine()
        Started.Add(started_process)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' socat, and the stand-in after it, may be ending already: the program closing its side ends them.
        For Each started_process As Process In Started
            Try
                ' Kill throws when the process has already exited, for example socat after the
                ' program closed its end. That case is ignored.
                started_process.Kill()
            Catch
            End Try
            ' Waiting for exit means both ptys are closed before their links are deleted.
            started_process.WaitForExit()
        Next
        ' File.Delete does not throw for a missing file, so a link socat already removed is fine.
        File.Delete(Port)
        File.Delete(Valve_Side)
    End Sub
End Class

''' <summary>
''' The stand-in with valves 10 and 11 for the main window's tests, and a port nothing answers on.
''' </summary>
Public Class ValveNetworkFixture
    Implements IDisposable

    Private ReadOnly Valves As New Valve_Stand_In(""), Silent As New Valve_Stand_In()
    ''' <summary>
    ''' Shared so the test classes can read the ports without taking the fixture in their
    ''' constructors. The fields are set once, when xUnit builds the fixture before the collection's
    ''' first test.
    ''' </summary>
    Public Shared Valve_Port, Silent_Port As String

    Public Sub New()
        Valve_Port = Valves.Port
        Silent_Port = Silent.Port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Valves.Dispose()
        Silent.Dispose()
    End Sub
End Class

''' <summary>
''' MainWindowTests and ValveWindowTests both name this collection. xUnit therefore runs them one at
''' a time, never in parallel, and builds one ValveNetworkFixture for all of them, which matters
''' because the windows share Application and the settings.
''' </summary>
<CollectionDefinition("Valve network")>
Public Class ValveNetworkCollection
    Implements ICollectionFixture(Of ValveNetworkFixture)
End Class

''' <summary>
''' Answers the modal windows the program opens (message boxes, the port dialog, file dialogs) from
''' a timer on the test thread; Captions lists every window answered, in order.
''' </summary>
Public Class Dialog_Answerer
    Implements IDisposable

    ''' <summary>
    ''' One entry per answer, taken from the window's title at the moment of answering. The same
    ''' window is listed again each time it is answered.
    ''' </summary>
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly Answer As Action(Of Form)
    ''' <summary>
    ''' A Windows Forms timer ticks on the test thread, and only while messages are pumped: by
    ''' Pump_Until, or by a modal window's own loop inside a PerformClick.
    ''' </summary>
    Private WithEvents Tick_Timer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' True from scheduling an answer until it runs, so the ticks in between never queue a second
    ''' answer to the same window.
    ''' </summary>
    Private Pending As Boolean

    Public Sub New(ByVal answer As Action(Of Form))
        Me.Answer = answer
        Tick_Timer.Start()
    End Sub

    Private Sub Tick_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tick_Timer.Tick
        ' The main window is not modal, so it is never picked. Among open modal windows, the last
        ' one in OpenForms is taken, which is the most recently opened.
        Dim dlg As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If Pending OrElse IsNothing(dlg) Then Exit Sub
        ' Answered later from the message loop, so a window the answer opens is answered too.
        Pending = True
        ' Posted rather than run in the tick, so the tick returns at once. If the answer opens
        ' another modal window, that window's message loop keeps the timer ticking.
        dlg.BeginInvoke(New MethodInvoker(Sub()
                                              Pending = False
                                              Captions.Add(dlg.Text)
                                              ' A window the answer does not fit is closed, so no test waits on it.
                                              Try
                                                  Answer(dlg)
                                              Catch
                                                  ' Covers any exception from the answer, such as
                                                  ' First finding no button with the wanted text.
                                                  dlg.Close()
                                              End Try
                                          End Sub))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops all further ticks. Captions stay readable after disposal, and Answering returns
        ' them then.
        Tick_Timer.Dispose()
    End Sub
End Class

Public Module Windows_Test

    ''' <summary>
    ''' Runs the message loop on the test thread while waiting, so timers, BeginInvoke calls and
    ''' form events all run. done is checked before each pump, so a condition that is already true
    ''' returns at once.
    ''' </summary>
    Public Sub Pump_Until(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim give_up As Date = Now.AddSeconds(seconds)
        Do Until done()
            If Now > give_up Then Throw New TimeoutException("Still waiting after " & seconds & " s")
            Application.DoEvents()
            ' A 10 ms sleep between pumps keeps the wait from spinning a core.
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Function All_Controls(ByVal parent As Control) As IEnumerable(Of Control)
        ' Lazy and depth-first: each control comes just before its own children. The result
        ' includes every nested control, not only the direct children.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All_Controls(c)))
    End Function

    Public Sub Click(ByVal dlg As Form, ByVal text As String)
        ' The & that marks a mnemonic is removed before comparing, so "&Ok" matches "Ok". If no
        ' button matches, First throws, and Dialog_Answerer then closes the window.
        All_Controls(dlg).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    ''' <summary>
    ''' Types a path into a (Mono) file dialog and presses its Save or Open button.
    ''' </summary>
    Public Sub Choose_File(ByVal dlg As Form, ByVal file_path As String)
        ' Matches the exact type ComboBox, not subclasses, and takes the last one in depth-first
        ' order as the file name box.
        All_Controls(dlg).Where(Function(c) c.GetType() Is GetType(ComboBox)).Last().Text = file_path
        ' The dialog counts as a Save dialog if any control reads exactly "Save"; otherwise Open
        ' is clicked.
        Click(dlg, If(All_Controls(dlg).Any(Function(c) c.Text = "Save"), "Save", "Open"))
    End Sub

    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches every descendant. If no control has the name, index 0 throws
        ' IndexOutOfRangeException; if the type is wrong, DirectCast throws InvalidCastException.
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Menu_Items(ByVal items As ToolStripItemCollection) As IEnumerable(Of ToolStripMenuItem)
        ' Flattens the whole menu tree, items before their drop-downs. Separators and other
        ' non-menu items are skipped by OfType.
        Return items.OfType(Of ToolStripMenuItem)().SelectMany(Function(i) {i}.Concat(Menu_Items(i.DropDownItems)))
    End Function

    Public Function Menu(ByVal form As Form, ByVal name As String) As ToolStripMenuItem
        ' Needs MainMenuStrip to be set on the form.
        Return Menu_Items(form.MainMenuStrip.Items).First(Function(i) i.Name = name)
    End Function

    Public Function Settings() As Configuration.ApplicationSettingsBase
        ' Reached by reflection on the program's assembly, through the shared Default property of
        ' its settings class. The result is cast to ApplicationSettingsBase, so values can be read
        ' and set by name.
        Return DirectCast(GetType(frmQuaveVikSetupMain).Assembly.GetType("QuaveVik_Setup.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
    End Function

    ''' <summary>
    ''' Opens the main window with port as the saved port, and waits until its ping has finished.
    ''' </summary>
    Public Function Start_Main(ByVal port As String) As frmQuaveVikSetupMain
        ' Written before the window is built, so the window finds this port as the saved one when
        ' it starts.
        Settings()("Serial_Port") = port
        Dim main As New frmQuaveVikSetupMain
        Dim shown As Boolean = False
        ' Shown fires after the first display, so the wait below cannot pass on a button state
        ' from before the window's startup ran.
        AddHandler main.Shown, Sub() shown = True
        main.Show()
        ' The wait ends when btnDiscover is enabled, which the summary ties to the ping having
        ' finished.
        Pump_Until(Function() shown AndAlso Find(Of Button)(main, "btnDiscover").Enabled)
        Return main
    End Function

    Public Sub Exit_Main(ByVal main As frmQuaveVikSetupMain)
        ' The exit question has an empty caption and is answered Yes. Any other box is answered
        ' OK.
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, If(dlg.Text = "", "Yes", "OK")))
            Menu(main, "tsmiExit").PerformClick()
            ' The window counts as closed only once it is disposed, not merely hidden.
            Pump_Until(Function() main.IsDisposed)
        End Using
    End Sub
End Module

<Collection("Valve network")>
Public Class MainWindowTests
    Implements IDisposable

    Private Main As frmQuaveVikSetupMain
    ''' <summary>
    ''' One fixed directory for every run, so files from earlier runs are overwritten, or deleted
    ''' first where their existence is checked.
    ''' </summary>
    Private ReadOnly Work_Dir As String = Path.Combine(Path.GetTempPath(), "QuaveVikSetup.Tests")

    Public Sub New()
        Directory.CreateDirectory(Work_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes only a window the test opened and left open. Exit_Main answers the exit question.
        If IsNothing(Main) = False AndAlso Main.IsDisposed = False Then Exit_Main(Main)
    End Sub

    Private ReadOnly Property Listing As ListBox
        Get
            Return Find(Of ListBox)(Main, "lbxDeviceListing")
        End Get
    End Property

    ''' <summary>
    ''' Captions are collected only while this call runs. The list is returned after the answerer is
    ''' disposed, and is still complete.
    ''' </summary>
    Private Function Answering(ByVal action As Windows.Forms.ToolStripItem, ByVal answer As Action(Of Form)) As List(Of String)
        Using answerer As New Dialog_Answerer(answer)
            action.PerformClick()
            ' Two conditions: the item may be disabled while its job runs, and a dialog may still
            ' be open after it is re-enabled. Both must be done before the call returns.
            Pump_Until(Function() action.Enabled AndAlso Application.OpenForms.Cast(Of Form)().All(Function(f) f.Modal = False))
            Return answerer.Captions
        End Using
    End Function

    <Fact>
    Public Sub Start_opens_the_saved_port_and_lists_the_valves_with_their_info()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Assert.NotEmpty(Listing.Items)
        Dim info As String = Find(Of TextBox)(Main, "tbxDeviceInfo").Text
        Assert.Contains("Serial Number", info)
        Assert.Contains("Firmware H", info)
    End Sub

    <Fact>
    Public Sub Start_without_a_port_asks_for_one_and_reports_a_port_that_will_not_open()
        ' Gathers the items the port dialog lists, from each time it opens.
        Dim offered As New List(Of Object)
        Using answerer As New Dialog_Answerer(Sub(dlg)
                                                  ' Any box other than the port dialog, here the open
                                                  ' error, is answered OK.
                                                  If dlg.Text <> "Select COM Port" Then Click(dlg, "OK") : Exit Sub
                                                  Dim port As ComboBox = All_Controls(dlg).OfType(Of ComboBox)().Single()
                                                  ' A port that won't open first, then the stand-in's.
                                                  port.Text = If(offered.Count = 0, "/dev/ttyUSB_none", ValveNetworkFixture.Valve_Port)
                                                  offered.AddRange(port.Items.Cast(Of Object)())
                                                  Click(dlg, "Open")
                                              End Sub)
            Main = Start_Main("")
            ' Expected order: the dialog, the error for the port that would not open, then the
            ' dialog again.
            Assert.Equal({"Select COM Port", "Port /dev/ttyUSB_none could not be opened", "Select COM Port"}, answerer.Captions)
        End Using
        Assert.Contains(ValveNetworkFixture.Valve_Port, offered)
        Assert.NotEmpty(Listing.Items)
    End Sub

    <Fact>
    Public Sub Cancel_in_the_port_dialog_exits()
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "Cancel"))
            ' An empty saved port makes the window ask for one at start. Cancel then closes the
            ' window, which the wait below sees as disposed.
            Settings()("Serial_Port") = ""
            Main = New frmQuaveVikSetupMain
            Main.Show()
            Pump_Until(Function() Main.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Refresh_and_Release_COM_port_list_the_valves_again()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Dim count As Integer = Listing.Items.Count
        Dim discover As Button = Find(Of Button)(Main, "btnDiscover")
        ' With the last row selected, the rows above it are removed first.
        Listing.SelectedIndex = count - 1
        discover.PerformClick()
        ' The same row count as before shows that every row removed by the refresh came back.
        Pump_Until(Function() discover.Enabled AndAlso Listing.Items.Count = count)
        Assert.Equal({"Sensor #1", "Sensor #2"}, Listing.Items.Cast(Of Object)().Select(Function(row) row.ToString()))
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "Open"))
            Menu(Main, "tsmiOpenCOMPort").PerformClick()
            ' The dialog is answered Open with the port it shows. The wait needs both that answer
            ' and a full listing again.
            Pump_Until(Function() answerer.Captions.Count > 0 AndAlso discover.Enabled AndAlso Listing.Items.Count = count)
            Assert.Equal({"Select COM Port"}, answerer.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub Enable_Stats_shows_the_accepted_bytes_in_the_status_bar()
        ' Starting from False means the first click turns stats on.
        Settings()("Enable_Stats") = False
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Dim status As ToolStripItem = Find(Of StatusStrip)(Main, "StatusStrip1").Items("lblCOM_Status")
        Menu(Main, "tsmiEnableStats").PerformClick()
        Pump_Until(Function() status.Text.StartsWith("Accepted Bytes: "))
        Assert.True(CBool(Settings()("Enable_Stats")))
        ' A second click turns stats off again, leaving the setting as it was found at the test's
        ' start.
        Menu(Main, "tsmiEnableStats").PerformClick()
    End Sub

    Private Sub Download_Valves(ByVal dmp_file As String)
        ' Deleted first, so the File.Exists check proves this download wrote the file.
        File.Delete(dmp_file)
        Assert.Equal({"Save Dump file as..."}, Answering(Menu(Main, "tsmiDownloadValves"), Sub(dlg) Choose_File(dlg, dmp_file)))
        Assert.True(File.Exists(dmp_file))
    End Sub

    <Fact>
    Public Sub Download_Valves_then_Upload_to_Valves_of_a_changed_v2_file_writes_the_valves()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Dim dmp_file As String = Path.Combine(Work_Dir, "valves.dmp")
        Dim csv_file As String = Path.Combine(Work_Dir, "valves.csv")
        Dim v2_file As String = Path.Combine(Work_Dir, "valves_v2.dmp")
        Dim errortext As String = "", warningtext As String = "", changed As Boolean
        Download_Valves(dmp_file)
        ' The library's CSV round trip turns the download (version 1) into a version 2 file.
        Assert.True(DumpRoutines.ConvertDMPtoCSV(dmp_file, csv_file, errortext, changed), errortext)
        ' Only the "Ride Height" row is rewritten, to 2.5 in both value columns. Every other row
        ' is kept as downloaded.
        File.WriteAllLines(csv_file, File.ReadAllLines(csv_file).Select(Function(line) If(line.StartsWith("Ride Height,"), "Ride Height,2.5,y,2.5,y", line)))
        Assert.True(DumpRoutines.ConvertCSVtoDMP(csv_file, v2_file, errortext, warningtext, changed), errortext)
        Assert.Equal({"Load Dump file..."}, Answering(Menu(Main, "tsmiUploadValves"), Sub(dlg) Choose_File(dlg, v2_file)))

        ' Refresh reads the valves again; a new download shows what they hold now.
        Dim discover As Button = Find(Of Button)(Main, "btnDiscover")
        discover.PerformClick()
        ' Two rows, one each for the fixture's valves 10 and 11.
        Pump_Until(Function() discover.Enabled AndAlso Listing.Items.Count = 2)
        Download_Valves(dmp_file)
        Assert.True(DumpRoutines.ConvertDMPtoCSV(dmp_file, csv_file, errortext, changed), errortext)
        ' The new download holds 2.5 in both columns, with "n" where "y" was written.
        Assert.Contains("Ride Height,2.5,n,2.5,n", File.ReadAllLines(csv_file))
    End Sub

    <Fact>
    Public Sub Upload_to_Valves_refuses_a_version_1_file()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Dim dmp_file As String = Path.Combine(Work_Dir, "valves_v1.dmp")
        Download_Valves(dmp_file)
        ' Only the file dialog gets the path; the error box that follows is answered OK.
        Dim captions As List(Of String) = Answering(Menu(Main, "tsmiUploadValves"), Sub(dlg) If dlg.Text = "Load Dump file..." Then Choose_File(dlg, dmp_file) Else Click(dlg, "OK"))
        ' The error caption quotes the full path of the refused file.
        Assert.Equal({"Load Dump file...", "Error opening file """ & dmp_file & """ for reading"}, captions)
    End Sub

    <Fact>
    Public Sub Load_Firmware_refuses_more_than_one_valve_and_asks_first_when_none_answers()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        ' With two valves listed, loading firmware is refused with this error.
        Assert.Equal({"Error Loading Firmware"}, Answering(Menu(Main, "tsmiLoadFirmware"), Sub(dlg) Click(dlg, "OK")))
        ' Closed so the window can be reopened on the silent port.
        Exit_Main(Main)
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "OK"))
            ' The "Unsuccessful Communication" box at start is answered OK here, so Start_Main can
            ' finish.
            Main = Start_Main(ValveNetworkFixture.Silent_Port)
        End Using
        ' Answering No leaves nothing loaded.
        Assert.Equal({"Proceed Loading Firmware"}, Answering(Menu(Main, "tsmiLoadFirmware"), Sub(dlg) Click(dlg, "No")))
    End Sub

    <Fact>
    Public Sub About_shows_the_product_name()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        Assert.Equal({"About QuaveVik Setup"}, Answering(Menu(Main, "tsmiAbout"), Sub(dlg) Click(dlg, "OK")))
    End Sub

    <Fact>
    Public Sub Manual_is_offered_only_when_the_manual_lies_beside_the_program()
        Dim manual As String = Path.Combine(Application.StartupPath, "H17640.pdf")
        ' Only the file's presence is tested, so empty content is enough. The file is created
        ' before the window opens.
        File.WriteAllText(manual, "")
        Try
            Main = Start_Main(ValveNetworkFixture.Valve_Port)
            Assert.True(Menu(Main, "tsmiManual").Enabled)
        Finally
            ' Removed even if the test fails, so later tests start without the file.
            File.Delete(manual)
        End Try
    End Sub

    <Fact>
    Public Sub Exit_asks_first_and_saves_the_port()
        Main = Start_Main(ValveNetworkFixture.Valve_Port)
        ' Cleared so the check after Reload can only pass if exit saved the port.
        Settings()("Serial_Port") = ""
        ' No to the exit question must leave the window open.
        Assert.Equal({""}, Answering(Menu(Main, "tsmiExit"), Sub(dlg) Click(dlg, "No")))
        Assert.False(Main.IsDisposed)
        Exit_Main(Main)
        ' Reload reads the stored settings again, so the value proves it was saved and not only
        ' held in memory.
        Settings().Reload()
        Assert.Equal(ValveNetworkFixture.Valve_Port, Settings()("Serial_Port"))
    End Sub

    <Fact>
    Public Sub No_valves_answering_shows_the_guide()
        Using answerer As New Dialog_Answerer(Sub(dlg) Click(dlg, "OK"))
            Main = Start_Main(ValveNetworkFixture.Silent_Port)
            ' The guide may appear after Start_Main has returned, so the test waits for the first
            ' answer.
            Pump_Until(Function() answerer.Captions.Count > 0)
            Assert.Equal({"Unsuccessful Communication"}, answerer.Captions)
        End Using
    End Sub
End Class
