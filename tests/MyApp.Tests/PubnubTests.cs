using System;
using System.Linq;
using System.Threading;
using M48Lib.Communication.Data;
using MyApp.MeasurementValue;
using System.Windows.Forms;
using Timer = System.Windows.Forms.Timer;
using M48Lib.Forms;
using Xunit;

// Remote calibration: the admin side (the main window's WorkspaceSync) and the station side
// (PubnubMessenger, run by PubnubUserManager) meet through the PubnubApi stand-in, in one process.
public class PubnubTests
{
    const string A2L = "ASAP2_VERSION 1 61\n/begin PROJECT P \"\"\n /begin MODULE M \"\"\n /end MODULE\n/end PROJECT\n";

    static void WaitFor(Func<bool> done, int ms = 20000)
    {
        DateTime end = DateTime.Now.AddMilliseconds(ms);
        while (!done() && DateTime.Now < end) Thread.Sleep(20);
        Assert.True(done());
    }

    static WorkspaceSync StartAdmin(Action start, Action<string, int> publishConnectInfo, string fw)
    {
        WorkspaceSync admin = new WorkspaceSync("ADMIN");
        admin.StartSubscribe();
        start();
        WaitFor(() => { publishConnectInfo(fw, 7); Thread.Sleep(100); return admin.ConnectInfos.Count == 1; });
        if (AppContext.GlobalState == null) AppContext.GlobalState = new ASAP2Lib.ASAP2(A2L, "M", true, null, "");
        return admin;
    }

    static WorkspaceSync StartAdmin(PubnubMessenger station, string fw)
    {
        return StartAdmin(station.Connect, station.PublishConnectInfo, fw);
    }

    static T Field<T>(object o, string name)
    {
        return M48LibTests.Field<T>(o, name);
    }

    /// <summary>Waits on the main window's thread, which runs the window's invokes and timers meanwhile.</summary>
    static void Pump(Func<bool> done)
    {
        DateTime end = DateTime.Now.AddSeconds(15);
        while (!done() && DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(10); }
        Assert.True(done());
    }

    [Fact]
    public void TheAdminWindowAndAStationExchangeASession()
    {
        Main main = M48LibTests.OpenMain();
        Assert.True((bool)M48LibTests.Call(main, "OpenWorkspace", M48LibTests.WriteWorkspace("")));
        M48LibTests.Call(main, "OpenPage", "KEY1");
        MyApp.BaseForm.BaseFormCollection forms = Field<MyApp.BaseForm.BaseFormCollection>(main, "baseForms");
        MyApp.Workspace sent = Field<MyApp.Workspace>(main, "workspace");
        PubnubMessenger station = new PubnubMessenger("PRG", "SW_SESSION");
        station.Connect();
        Field<ToolStripMenuItem>(main, "ManualMenuItem").PerformClick();
        ToolStripItemCollection list = Field<ToolStripDropDownButton>(main, "LanguageButton").DropDownItems;
        Pump(() => { station.PublishConnectInfo("FW1.02", 7); return list.Count == 1; });
        Assert.Equal("00000007, cS : SW_SESSION, Fw : FW1.02", list[0].Text);

        MyApp.Workspace received = null;
        bool standby = false;
        station.WorkspaceReceived += (s, e) => received = e.Workspace;
        Field<WorkspaceSync>(main, "workspaceSync").StatusChanged += (s, e) => standby |= e.StatusText == Strings.PC_Sensor_Standby;
        list[0].PerformClick();
        Pump(() => received != null && standby);
        Assert.Equal(sent.ASAP2Text, received.ASAP2Text);
        Assert.Equal(sent.Configs.Count, received.Configs.Count);
        Thread.Sleep(200); // the admin readies itself for the calibration just after that status

        bool connected = false;
        station.CalibrationCompleted += (s, e) => connected = true;
        MyApp.Calibration2.CalibrationItemCollection items = new MyApp.Calibration2.CalibrationItemCollection();
        items.Add(new MyApp.Calibration2.CalibrationItem("TempLimit", "90.0", "degC"));
        station.StartCalibration(new MyApp.Calibration2.Document(items));
        Pump(() => connected && station.IsConnected && forms.CollectCalibration2Items("").Any(i => i.PhysValues[0] == "90.0"));

        MeasurementValueItemCollection values = new MeasurementValueItemCollection();
        values.Add(new MeasurementValueItem("EngineTemp", "85.5", "degC"));
        station.StartMeasurement(new MyApp.MeasurementValue.Document(values));
        Pump(() => forms.CollectMeasurementValueItems().Any(i => i.Name == "EngineTemp" && i.PhysValues[0] == "85.5"));

        ItemsToWrite toStation = null;
        station.ItemsToWriteReceived += (s, e) => toStation = e.ItemsToWrite;
        AdjustableToWriteCollection adjustables = new AdjustableToWriteCollection();
        adjustables.Add(new AdjustableToWrite("TempLimit", "95"));
        forms.SetAdjustablesToBePulledForWrite(adjustables);
        Pump(() => toStation != null);
        Assert.Equal("95", toStation.AdjustablesToWrite.Single().PhysValue);

        string fromAdmin = null;
        station.ChatReceived += (s, e) => fromAdmin = e.Text;
        M48LibTests.Call(main, "bby", null, new M48Lib.Main.ChatForm.MessageEnteredEventArgs("hello station"));
        station.SendChatMessage("hello admin");
        Pump(() => fromAdmin == "hello station" && Field<TextBox>(Field<M48Lib.Main.ChatForm>(main, "ChatWindow"), "log").Text.Contains("hello admin"));

        station.Disconnect(new M48Lib.Communication.Workers.BaseWorker.WorkerResult());
        Pump(() => !Field<WorkspaceSync>(main, "workspaceSync").IsBusy && !Field<Timer>(main, "AutoSaveTimer").Enabled);
        main.Dispose();
    }

    [Fact]
    public void AWorkspacePartNotAcknowledgedEndsTheSessionWithAnError()
    {
        PubnubMessenger station = new PubnubMessenger("PRG", "SW_LOST");
        WorkspaceSync admin = StartAdmin(station, "FW2");
        station.Disconnect(new M48Lib.Communication.Workers.BaseWorker.WorkerResult());
        WorkspaceSync.WorkerCompletedArgs done = null;
        admin.WorkerCompleted += (s, e) => done = e;
        Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW2" }));
        WaitFor(() => done != null);
        Assert.True(done.Result.HasError);
        Assert.Equal(Strings.PC_Workspace_SendFail, done.Result.Message);
        Assert.False(admin.IsBusy);
    }

    [Fact]
    public void TheStationRefusesAWorkspaceWithoutWorkerAndTheAdminHearsIt()
    {
        M48LibTests.BehindLicence();
        M48Lib.Forms.PubnubUserManager station = new M48Lib.Forms.PubnubUserManager((type, status) => { }, new M48Lib.Main.ChatForm());
        WorkspaceSync admin = StartAdmin(station.Start, station.PublishConnectInfo, "FW3");
        WorkspaceSync.WorkerCompletedArgs done = null;
        admin.WorkerCompleted += (s, e) => done = e;
        Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW3" }));
        WaitFor(() => done != null);
        Assert.Equal("No Worker!", done.Result.Message);
        Assert.False(station.IsStarted());
    }
}
