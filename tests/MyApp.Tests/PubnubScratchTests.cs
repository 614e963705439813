using System;
using System.Diagnostics;
using System.Threading;
using Xunit;
public class PubnubScratchTests
{
    [Fact]
    public void NoWorker()
    {
        AppContext.Environment2 = new LicenseSource(FileVersionInfo.GetVersionInfo(typeof(AppContext).Assembly.Location), new M48Lib.ReleaseInfo { ProductName = "PRG" });
        string status = null;
        var station = new M48Lib.Forms.PubnubUserManager((t, o) => status = o as string, new M48Lib.Main.ChatForm());
        station.Start();
        WorkspaceSync admin = new WorkspaceSync("ADMIN");
        admin.StartSubscribe();
        DateTime end = DateTime.Now.AddSeconds(10);
        while (admin.ConnectInfos.Count == 0 && DateTime.Now < end) { station.PublishConnectInfo("FW1.02", 7); Thread.Sleep(100); }
        Assert.Equal(1, admin.ConnectInfos.Count);
        AppContext.GlobalState = new ASAP2Lib.ASAP2("ASAP2_VERSION 1 61\n/begin PROJECT P \"\"\n /begin MODULE M \"\"\n /end MODULE\n/end PROJECT\n", "", true, null, "");
        WorkspaceSync.WorkerCompletedArgs done = null;
        admin.WorkerCompleted += (s, e) => done = e;
        Assert.True(admin.TryStartWorkspace(admin.ConnectInfos[0].GetMenuText(), new MyApp.Workspace(true) { ExpectedFirmwareVersion = "FW1" }));
        end = DateTime.Now.AddSeconds(20);
        while (done == null && DateTime.Now < end) Thread.Sleep(50);
        Assert.NotNull(done);
        Assert.Equal("No Worker!", done.Result.Message);
    }
}
