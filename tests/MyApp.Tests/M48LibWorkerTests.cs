using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ASAP2Lib;
using CAN_LIB.Peak.Can.Basic;
using M48Lib.Communication.Workers;
using MyApp.BaseForm;
using Xunit;

// The ECU workers against their stand-ins, with the forms of a workspace as the program joins them.
public class M48LibWorkerTests
{
    const string CcpSetting = "cro=0x600;dto=0x601;station=0x10;id=FW1";

    /// <summary>The workspace of M48LibTests.WriteWorkspace, restored into forms as the main window does.</summary>
    internal static BaseFormCollection Forms(MyApp.Workspace ws)
    {
        M48LibTests.BehindLicence();
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        AppContext.GlobalState = new ASAP2(ws.ASAP2Text, ws.MainModuleName, ws.LeastSignificantByteFirst);
        BaseFormCollection forms = new BaseFormCollection(AppContext.Environment2.fe.cdk, Path.GetTempPath(), null);
        ws.Configs.RefreshNodes(new ASAP2_SectionsForm(AppContext.GlobalState, true).FindNode);
        forms.SetCurrentAsap2(AppContext.GlobalState);
        forms.RestoreConfigs(ws.Configs, null, 800);
        forms.SelectedPageKey = "KEY1";
        return forms;
    }

    static MyApp.Workspace CcpWorkspace(string type)
    {
        MyApp.Workspace ws = MyApp.Workspace.OpenCx(M48LibTests.WriteWorkspace(type), true);
        ws.CCP_CRO = 0x600; ws.CCP_DTO = 0x601; ws.CCP_Baudrate_ComboBoxIndex = new CAN_LIB.CAN_HW.CanBaudRateCollection().GetIndex(TPCANBaudrate.PCAN_BAUD_38K4); ws.CCP_StationId = 0x10; ws.ExpectedFirmwareVersion = "FW1";
        ws.MemoryMaps.Add(new CommonLib.Memory.Map("RAM") { Ranges = new CommonLib.Memory.RangeCollection { new CommonLib.Memory.Range(0x1000, 0x100F) } });
        return ws;
    }

    [Fact]
    public void MeasurementThatFitsNoTelegramIsLeftOut()
    {
        var a2 = new ASAP2(File.ReadAllText("forms.a2l"), "Engine", true);
        var measurements = new M48Lib.Communication.Data.MeasurementToReadCollection { new M48Lib.Communication.Data.MeasurementToRead(a2.Get_MeasurementObject("EngineTemp")) };
        // A buffer below 8 bytes holds no 4-byte block after the 4-byte header.
        var telegrams = System.Threading.Tasks.Task.Run(() => measurements.ToMultiAddrs(7));
        Assert.True(telegrams.Wait(5000));
        Assert.Empty(telegrams.Result);
    }

    static void Pump(Func<bool> done, int ms = 20000)
    {
        DateTime end = DateTime.Now.AddMilliseconds(ms);
        while (!done() && DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(10); }
        Assert.True(done());
    }

    static string Shown(BaseFormCollection forms, string name)
    {
        return forms.CollectMeasurementValueItems().Where(i => i.Name == name).Select(i => i.PhysValues[0]).FirstOrDefault();
    }

    [Theory]
    [InlineData("ccp_pcan")]
    [InlineData("CCP via LIN-BUS (PEAK PCAN-LAN)")]
    public void CcpWorkersShowMeasurementsAndWriteParameters(string type)
    {
        using (CcpEcu ecu = CcpEcu.Start(CcpSetting))
        {
            ecu.Load(new byte[] { 0x00, 0xFA }, 0x1000); // 250 * 0.5 - 40 = 85 degC
            MyApp.Workspace ws = CcpWorkspace(type);
            BaseFormCollection forms = Forms(ws);
            BaseWorker worker = WorkerHelper.WorkerItems.CreateInstance(type, ws, forms);
            Assert.True(worker.RunMain());
            Pump(() => (Shown(forms, "EngineTemp") ?? "").Contains("85"));

            MyApp.Calibration2.CalibrationItemCollection items = new MyApp.Calibration2.CalibrationItemCollection();
            items.Add(new MyApp.Calibration2.CalibrationItem("TempLimit", "90", "degC"));
            forms.RestoreCalibration2Items(items, true);
            Pump(() => ecu.Peek(0x2000) == 0x01 && ecu.Peek(0x2001) == 0x04); // (90 + 40) / 0.5 = 0x0104
            worker.Cancel();
            Pump(() => !worker.IsBusy());
        }
    }

    /// <summary>The LCAN worker meets an ECU with a seed and key: unlock and programming keys as the workspace holds them.</summary>
    [Theory]
    [InlineData("ccp_pcan", "")]
    [InlineData("CCP via LIN-BUS (PEAK PCAN-LAN)", "A1B2C3D4E5F6")]
    public void CcpWorkerUploadsAndDownloadsAMemoryMap(string type, string key)
    {
        using (CcpEcu ecu = CcpEcu.Start(CcpSetting + (key == "" ? "" : ";seed=12345678;key=" + key)))
        {
            ecu.Load(Enumerable.Range(1, 16).Select(i => (byte)i).ToArray(), 0x1000);
            MyApp.Workspace ws = CcpWorkspace(type);
            ws.UnlockStringIsHexValues = true; ws.UnlockString = ws.PGM_UnlockString = key;
            ws.MemoryMaps[0].NonVolatileMemory = key == ""; // LCAN to RAM: its flash path sends S19 text, placeholder-bound
            BaseWorker worker = WorkerHelper.WorkerItems.CreateInstance(type, ws, Forms(ws));
            RunWorkerCompletedEventArgs done = null;
            worker.RunCompleted += (s, e) => done = e;
            Func<byte[]> upload = () =>
            {
                done = null;
                Assert.True(worker.RunUpload(new BaseWorker.UploadParams(ws.MemoryMaps[0])));
                Pump(() => done != null);
                BaseWorker.UploadResult up = (BaseWorker.UploadResult)done.Result;
                Assert.False(up.CurrentWorkerResult.HasError, up.CurrentWorkerResult.ErrorString());
                return up.Blocks.GetBytes(0x1000, 16);
            };
            byte[] image = upload();
            Assert.Equal(Enumerable.Range(1, 16).Select(i => (byte)i), image);

            image[4] = 0xAB;
            byte[] record = new byte[] { 16, 0x10, 0x00, 0 }.Concat(image).ToArray();
            string hex = Path.GetTempFileName() + ".hex"; // Intel HEX: one data record at 0x1000, then the end record
            File.WriteAllText(hex, ":" + BitConverter.ToString(record).Replace("-", "") + ((byte)-record.Sum(b => b)).ToString("X2") + "\n:00000001FF\n");
            done = null;
            Assert.True(worker.RunDownload(new BaseWorker.DownloadParams(M48Lib.Utils.Common.GetFileFormat(hex), ws.MemoryMaps[0]) { Tag = File.ReadAllText(hex) }));
            Pump(() => done != null);
            Assert.False(((BaseWorker.WorkerResult)done.Result).HasError);
            Assert.Equal(image, upload());
            if (key == "") return;

            ws.UnlockString = "000000000000"; // a wrong key
            done = null;
            Assert.True(worker.RunMain());
            Pump(() => done != null, 60000);
            Assert.Equal("[ERROR]:Error establishing a CCP session", ((BaseWorker.WorkerResult)done.Result).ErrorString());
            Assert.False(worker.Connected);
        }
    }

    [Fact]
    public void ConnectWithNoEcuEndsWithAnError()
    {
        MyApp.Workspace ws = CcpWorkspace("ccp_pcan");
        BaseWorker worker = WorkerHelper.WorkerItems.CreateInstance("ccp_pcan", ws, Forms(ws));
        RunWorkerCompletedEventArgs done = null;
        worker.RunCompleted += (s, e) => done = e;
        Assert.True(worker.RunMain());
        Pump(() => done != null, 60000);
        Assert.True(((BaseWorker.WorkerResult)done.Result).HasError);
        Assert.False(worker.Connected);

        // The plain worker that the main window starts with can be stopped and reports its end too.
        BaseWorker first = new BaseWorker();
        RunWorkerCompletedEventArgs ended = null;
        first.RunCompleted += (s, e) => ended = e;
        Assert.True(first.RunMain());
        first.Cancel();
        Pump(() => ended != null, 5000);
    }

    /// <summary>Fills in and confirms the address dialog the socket worker asks with.</summary>
    static void AnswerAddressDialog(string address, int port)
    {
        System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            Form f = Application.OpenForms.OfType<CommonLibVB.AddressForm>().FirstOrDefault();
            if (f == null) return;
            timer.Stop();
            f.Controls.Find("textBoxAddress", true)[0].Text = address;
            f.Controls.Find("textBoxPort", true)[0].Text = port.ToString();
            ((Button)f.Controls.Find("btnOk", true)[0]).PerformClick();
        };
        timer.Start();
    }

    /// <summary>The socket worker asks for the stand-in's port; the plain one takes the serial line that
    /// worked last, here a pty that socat joins to the stand-in's port.</summary>
    [Theory]
    [InlineData("SmartEmbeddedSocket")]
    [InlineData("Smart worker")]
    public void SmartWorkersShowMeasurementsOfTheEvsabexEcu(string type)
    {
        EvsabexEcu.EvsabexEcu ecu = new EvsabexEcu.EvsabexEcu(0, "FW1", 16);
        string pty = Path.Combine(Path.GetTempPath(), "evs_" + Guid.NewGuid().ToString("N").Substring(0, 8));
        System.Diagnostics.Process socat = null;
        try
        {
            ecu.Memory[0x1000] = 0x00; ecu.Memory[0x1001] = 0xFA;
            MyApp.Workspace ws = CcpWorkspace(type);
            ws.FirmwareVersionMaxLength = 16; ws.MaxSerialReadErrors = 3; ws.DefaultBaudRate = 115200;
            ws.ReadBufferMaxLength = ws.ReadMultiBufferMaxLength = ws.WriteBufferMaxLength = 16;
            BaseFormCollection forms = Forms(ws);
            if (type == "SmartEmbeddedSocket")
                AnswerAddressDialog("127.0.0.1", ecu.Port);
            else
            {
                socat = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("socat", "pty,raw,echo=0,link=" + pty + " tcp:127.0.0.1:" + ecu.Port) { UseShellExecute = false });
                Pump(() => File.Exists(pty), 5000);
                new max_Comm.UserSettings("evsabex_serial_exchanger").Save_LastValidCom(pty);
            }
            BaseWorker worker = WorkerHelper.WorkerItems.CreateInstance(type, ws, forms);
            Assert.True(worker.RunMain());
            Pump(() => (Shown(forms, "EngineTemp") ?? "").Contains("85"));
            worker.Cancel();
            Pump(() => !worker.IsBusy());
        }
        finally
        {
            socat?.Kill();
            File.Delete(pty);
            ecu.Stop();
        }
    }

    /// <summary>
    /// Only the parameter form: with a measurement to read, max_Comm's MultiAddr (base address
    /// masked through its number placeholder) fits it into no telegram, so ToMultiAddrs skips it.
    /// </summary>
    [Fact]
    public void ProcomWorkerReadsAndWritesParametersOfTheLc02Peer()
    {
        string pty = Path.Combine(Path.GetTempPath(), "lc02_" + Guid.NewGuid().ToString("N").Substring(0, 8));
        System.Diagnostics.Process socat = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("socat", "pty,raw,echo=0,link=" + pty + "a pty,raw,echo=0,link=" + pty + "b") { UseShellExecute = false });
        try
        {
            Pump(() => File.Exists(pty + "a") && File.Exists(pty + "b"), 5000);
            Lc02Peer.Lc02Peer peer = new Lc02Peer.Lc02Peer(pty + "b", "FW1");
            peer.Memory[0x2000] = 0x00; peer.Memory[0x2001] = 0xFA;
            new max_Comm.UserSettings(StringLookup.Get(13056)).Save_LastValidCom(pty + "a"); // the port the exchanger tries first
            MyApp.Workspace ws = CcpWorkspace("Procom");
            ws.MaxSerialReadErrors = 3;
            ws.ReadBufferMaxLength = ws.ReadMultiBufferMaxLength = ws.WriteBufferMaxLength = 16;
            ws.Configs.RemoveAt(0);
            BaseFormCollection forms = Forms(ws);
            BaseWorker worker = WorkerHelper.WorkerItems.CreateInstance("Procom", ws, forms);
            Assert.True(worker.RunMain());
            Pump(() => forms.CollectCalibration2Items("").Any(i => i.PhysValues[0].StartsWith("85")));
            MyApp.Calibration2.CalibrationItemCollection items = new MyApp.Calibration2.CalibrationItemCollection();
            items.Add(new MyApp.Calibration2.CalibrationItem("TempLimit", "90", "degC"));
            forms.RestoreCalibration2Items(items, true);
            Pump(() => peer.Memory[0x2000] == 0x01 && peer.Memory[0x2001] == 0x04);
            worker.Cancel();
            Pump(() => !worker.IsBusy());
            peer.Close();
        }
        finally
        {
            socat.Kill();
        }
    }

    /// <summary>The workers' trace window, fed on its own thread while that thread pumps no message and its timer refreshes it.</summary>
    [Fact]
    public void TraceWindowTakesMessagesOnItsOwnThreadWhileItsTimerRefreshes()
    {
        bool fed = false;
        Thread ui = new Thread(() =>
        {
            var trace = new M48Lib.Forms.TraceForm.SimpleTraceForm();
            trace.Show();
            for (DateTime end = DateTime.Now.AddSeconds(1.5); DateTime.Now < end; Thread.Sleep(5))
                trace.AddMessage("TX", new byte[] { 1, 2 });
            fed = true;
            trace.Close();
            Application.DoEvents();
        }) { IsBackground = true };
        ui.SetApartmentState(ApartmentState.STA);
        ui.Start();
        Assert.True(ui.Join(10000) && fed);
    }
}
