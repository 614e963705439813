using System;
using System.Linq;
using System.Threading;
using M48Lib.Communication.Data;
using MyApp.MeasurementValue;
using Xunit;

// Remote calibration: the admin side (WorkspaceSync) and the station side (PubnubMessenger) meet
// through the PubnubApi stand-in, in one process.
public class PubnubTests
{
    const string A2L = "ASAP2_VERSION 1 61\n/begin PROJECT P \"\"\n /begin MODULE M \"\"\n /end MODULE\n/end PROJECT\n";

    static void WaitFor(Func<bool> done, int ms = 20000)
    {
        DateTime end = DateTime.Now.AddMilliseconds(ms);
        while (!done() && DateTime.Now < end) Thread.Sleep(20);
        Assert.True(done());
    }

    static WorkspaceSync StartAdmin(PubnubMessenger station, string fw)
    {
        WorkspaceSync admin = new WorkspaceSync("ADMIN");
        admin.StartSubscribe();
        station.Connect();
        WaitFor(() => { station.PublishConnectInfo(fw, 7); Thread.Sleep(100); return admin.ConnectInfos.Count == 1; });
        AppContext.GlobalState = new ASAP2Lib.ASAP2(A2L, "M", true, null, "");
        return admin;
    }

    [Fact]
    public void AdminAndStationExchangeASession()
    {
        PubnubMessenger station = new PubnubMessenger("PRG", "SW_SESSION");
        WorkspaceSync admin = StartAdmin(station, "FW1.02");
        Assert.Equal("00000007, cS : SW_SESSION, Fw : FW1.02", admin.ConnectInfos[0].GetMenuText());

        MyApp.Workspace received = null, sent = new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW1", ASAP2Text = A2L + string.Concat(Enumerable.Range(0, 1500).Select(i => Guid.NewGuid())) };
        bool standby = false;
        station.WorkspaceReceived += (s, e) => received = e.Workspace;
        admin.StatusChanged += (s, e) => standby |= e.StatusText == Strings.PC_Sensor_Standby;
        MyApp.Calibration2.Document calibration = null;
        admin.DocumentReceived += (s, e) => calibration = e.Document;
        Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), sent));
        WaitFor(() => received != null && standby);
        Assert.Equal(sent.ASAP2Text, received.ASAP2Text);
        Thread.Sleep(200); // the admin readies itself for the calibration just after that status

        bool connected = false;
        station.CalibrationCompleted += (s, e) => connected = true;
        MyApp.Calibration2.CalibrationItemCollection items = new MyApp.Calibration2.CalibrationItemCollection();
        items.Add(new MyApp.Calibration2.CalibrationItem("TempLimit", "90", "degC"));
        station.StartCalibration(new MyApp.Calibration2.Document(items));
        WaitFor(() => calibration != null && connected && station.IsConnected);
        Assert.Equal("90", calibration.CalibrationItems.Single().PhysValues[0]);

        MyApp.MeasurementValue.Document measured = null;
        admin.MeasurementReceived += (s, e) => measured = e.Measurement;
        MeasurementValueItemCollection values = new MeasurementValueItemCollection();
        values.Add(new MeasurementValueItem("EngineTemp", "85.5", "degC"));
        station.StartMeasurement(new MyApp.MeasurementValue.Document(values));
        WaitFor(() => measured != null);
        Assert.Equal("EngineTemp [degC]:85.5", measured.MeasurementValueItems.Single().ToString());

        ItemsToWrite toStation = null;
        bool acknowledged = false;
        station.ItemsToWriteReceived += (s, e) => toStation = e.ItemsToWrite;
        admin.ItemsToWriteReceived += (s, e) => acknowledged = true;
        AdjustableToWriteCollection adjustables = new AdjustableToWriteCollection();
        adjustables.Add(new AdjustableToWrite("TempLimit", "95"));
        admin.StartItemsToWrite(new ItemsToWrite(adjustables, new MapVectorToWriteCollection(), new MeasurementToWriteCollection()));
        WaitFor(() => toStation != null && acknowledged);
        Assert.Equal("95", toStation.AdjustablesToWrite.Single().PhysValue);

        string toAdmin = null, fromAdmin = null;
        admin.LogMessage += (s, e) => toAdmin = e.Text;
        station.ChatReceived += (s, e) => fromAdmin = e.Text;
        admin.SendAdminChat("hello station");
        station.SendChatMessage("hello admin");
        WaitFor(() => toAdmin == "hello admin" && fromAdmin == "hello station");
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
}
