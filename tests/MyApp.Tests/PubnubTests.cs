using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ASAP2Lib;
using CAN_LIB.Peak.Can.Basic;
using M48Lib.Communication.Data;
using M48Lib.Communication.Workers;
using M48Lib.Forms;
using M48Lib.Forms.Connects;
using MyApp.FormConfig;
using Xunit;

// Remote calibration: the admin side (WorkspaceSync, as the main window creates it) and the station
// side (the connect window, which announces the firmware its driver reads from the ECU, and its
// PubnubUserManager, running CcpLcanDirectWorker against the CCP ECU stand-in) meet through the
// PubnubApi stand-in, in one process.
public class PubnubTests
{
    /// <summary>Waits on this thread, which runs the station's invokes and the admin's timer meanwhile.</summary>
    static void Pump(Func<bool> done, int seconds = 15)
    {
        DateTime end = DateTime.Now.AddSeconds(seconds);
        while (!done() && DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(10); }
        Assert.True(done());
    }

    /// <summary>A station's ECU, its driver connected to it as the station's connected workspace leaves it.</summary>
    static CcpEcu StationEcu(string id)
    {
        CcpEcu ecu = CcpEcu.Start("cro=0x6A0;dto=0x6A1;station=0x21;id=" + id);
        Drivers.LcanDriver.SetCRO(0x6A0);
        Drivers.LcanDriver.SetDTO(0x6A1);
        Drivers.LcanDriver.SetStationAddress(0x21);
        Assert.Equal(0, Drivers.LcanDriver.Connect());
        return ecu;
    }

    /// <summary>The connect window, as the launcher starts it for a connect product.</summary>
    static ConnectForm NewStation()
    {
        M48LibTests.BehindLicence();
        return new ConnectForm();
    }

    /// <summary>The connect window's load starts its station, and its alive timer announces it until the admin lists it.</summary>
    static WorkspaceSync StartAdmin(ConnectForm form, string ecu_id)
    {
        WorkspaceSync admin = new WorkspaceSync("ADMIN");
        admin.StartSubscribe();
        form.Show();
        Pump(() => admin.ConnectInfos.Count == 1);
        Assert.Equal(ecu_id, admin.ConnectInfos[0].FirmwareVersion);
        M48LibTests.Field<System.Windows.Forms.Timer>(form, "aliveTimer").Stop();
        AppContext.GlobalState = new ASAP2(M48LibTests.A2L, "M", false, null, "");
        return admin;
    }

    [Fact]
    public void AdminAndStationRunASessionAgainstTheEcu()
    {
        using (CcpEcu ecu = StationEcu("FW1.02"))
        {
            ecu.Load(new byte[] { 0x00, 0xFA }, 0x1000); // EngineTemp 85
            ecu.Load(new byte[] { 0x00, 0xB4 }, 0x2000); // TempLimit 50
            ConnectForm form = NewStation();
            WorkspaceSync admin = StartAdmin(form, "FW1.02");
            PubnubUserManager station = M48LibTests.Field<PubnubUserManager>(form, "pubnub");
            M48Lib.Main.ChatForm chat = M48LibTests.Field<M48Lib.Main.ChatForm>(station, "chatForm");
            Assert.Equal("00000000, cS : " + AppContext.Environment2.gf() + ", Fw : FW1.02", admin.ConnectInfos[0].GetMenuText());

            MyApp.Workspace ws = new MyApp.Workspace(true)
            {
                ASAP2Text = M48LibTests.A2L, MainModuleName = "M", WorkerType = "CCP via LIN-BUS (PEAK PCAN-LAN)", ExpectedFirmwareVersion = "FW1",
                CCP_CRO = 0x6A0, CCP_DTO = 0x6A1, CCP_StationId = 0x21, CCP_Baudrate_ComboBoxIndex = 14
            };
            FormConfigData data = new FormConfigData(1, "KEY1", 800);
            data.Items.Add(new ASAP2_SectionsForm.TreeNode("EngineTemp") { IsMeasurement = true });
            ws.Configs.Add(data);
            FormConfigParameter parameter = new FormConfigParameter(2, "KEY1", 800);
            parameter.Items.Add(new ASAP2_SectionsForm.TreeNode("TempLimit"));
            ws.Configs.Add(parameter);
            admin.SetCurrentPageKey("KEY1");
            MyApp.Calibration2.Document calibration = null;
            MyApp.MeasurementValue.Document measured = null;
            admin.DocumentReceived += (s, e) => calibration = e.Document;
            admin.MeasurementReceived += (s, e) => measured = e.Measurement;
            Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), ws));
            Pump(() => calibration != null && measured != null && measured.MeasurementValueItems.Any(i => i.HasPhysValues()));
            Assert.Equal("50.0", calibration.CalibrationItems.Single(i => i.Name == "TempLimit").PhysValues[0].Trim());
            Assert.Equal("85.0", measured.MeasurementValueItems.Single(i => i.Name == "EngineTemp").PhysValues[0].Trim());

            bool acknowledged = false;
            admin.ItemsToWriteReceived += (s, e) => acknowledged = true;
            AdjustableToWriteCollection adjustables = new AdjustableToWriteCollection();
            adjustables.Add(new AdjustableToWrite("TempLimit", "95"));
            admin.StartItemsToWrite(new ItemsToWrite(adjustables, new MapVectorToWriteCollection(), new MeasurementToWriteCollection()));
            Pump(() => acknowledged && ecu.Peek(0x2000) == 0x01 && ecu.Peek(0x2001) == 0x0E);

            string toAdmin = null;
            admin.LogMessage += (s, e) => toAdmin = e.Text;
            admin.SendAdminChat("hello station");
            Pump(() => chat.Visible && M48LibTests.Field<TextBox>(chat, "log").Text.Contains("hello station"));
            M48LibTests.Field<TextBox>(chat, "input").Text = "hello admin";
            M48LibTests.Field<Button>(chat, "send").PerformClick();
            Pump(() => toAdmin == "hello admin");

            WorkspaceSync.WorkerCompletedArgs done = null;
            admin.WorkerCompleted += (s, e) => done = e;
            M48LibTests.Field<BaseWorker>(station, "worker").Cancel();
            Pump(() => done != null && !admin.IsBusy);
            form.Close();
        }
    }

    [Fact]
    public void TheStationRefusesAWorkspaceWithoutWorkerAndTheAdminHearsIt()
    {
        using (StationEcu("FW3"))
        {
            ConnectForm form = NewStation();
            WorkspaceSync admin = StartAdmin(form, "FW3");
            WorkspaceSync.WorkerCompletedArgs done = null;
            int completions = 0;
            admin.WorkerCompleted += (s, e) => { done = e; completions++; };
            Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW3" }));
            Pump(() => done != null);
            Assert.Equal("No Worker!", done.Result.Message);
            // After the session the connect window offers the station again.
            Pump(() => M48LibTests.Field<PubnubUserManager>(form, "pubnub").IsStarted() && M48LibTests.Field<System.Windows.Forms.Timer>(form, "aliveTimer").Enabled);
            form.Close();
            // The ended session gets no second result once the calibration wait (about 12 s) runs out.
            for (DateTime end = DateTime.Now.AddSeconds(14); DateTime.Now < end; Thread.Sleep(10)) Application.DoEvents();
            Assert.Equal(1, completions);
            Drivers.LcanDriver.CloseCommunication();
        }
    }

    [Fact]
    public void AWorkspacePartNotAcknowledgedEndsTheSessionWithAnError()
    {
        using (StationEcu("FW2"))
        {
            ConnectForm form = NewStation();
            WorkspaceSync admin = StartAdmin(form, "FW2");
            M48LibTests.Field<PubnubMessenger>(M48LibTests.Field<PubnubUserManager>(form, "pubnub"), "messenger").Disconnect(new BaseWorker.WorkerResult());
            WorkspaceSync.WorkerCompletedArgs done = null;
            admin.WorkerCompleted += (s, e) => done = e;
            Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW2" }));
            Pump(() => done != null, 20);
            Assert.True(done.Result.HasError);
            Assert.Equal(Strings.PC_Workspace_SendFail, done.Result.Message);
            Assert.False(admin.IsBusy);
            Drivers.LcanDriver.CloseCommunication();
        }
    }
}
