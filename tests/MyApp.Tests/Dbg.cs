using System; using System.Linq; using System.Threading; using System.Windows.Forms; using CAN_LIB.Peak.Can.Basic; using M48Lib.Communication.Workers; using Xunit;
public class DbgTests {
  [Fact] public void Dbg() {
    using (CcpEcu ecu = CcpEcu.Start("cro=0x600;dto=0x601;station=0x10;id=FW1")) {
      ecu.Load(new byte[] { 0x00, 0xFA }, 0x1000);
      var ws = MyApp.Workspace.OpenCx(M48LibTests.WriteWorkspace("ccp_pcan"), true);
      ws.CCP_CRO = 0x600; ws.CCP_DTO = 0x601; ws.CCP_StationId = 0x10; ws.ExpectedFirmwareVersion = "FW1";
      var forms = (MyApp.BaseForm.BaseFormCollection)typeof(M48LibWorkerTests).GetMethod("Forms", System.Reflection.BindingFlags.NonPublic|System.Reflection.BindingFlags.Static).Invoke(null, new object[]{ws});
      Console.WriteLine("forms " + forms.Count + " meas " + forms.CollectMeasurementsToRead().Count + " adj " + forms.CollectAdjustablesToRead().Count);
      var w = WorkerHelper.WorkerItems.CreateInstance("ccp_pcan", ws, forms);
      object res = null; w.RunCompleted += (s, e) => res = e.Error ?? e.Result;
      w.EcuConnected += (s,e) => Console.WriteLine("connected");
      w.PeriodicTick += (s,e) => Console.Write("t");
      Assert.True(w.RunMain());
      var end = DateTime.Now.AddSeconds(8); while (DateTime.Now < end && res == null) { Application.DoEvents(); Thread.Sleep(10); }
      Console.WriteLine("res " + (res is BaseWorker.WorkerResult r ? r.ErrorString() : res?.ToString()));
      foreach (var i in forms.CollectMeasurementValueItems()) Console.WriteLine(i.Name + "=" + string.Join(",", i.PhysValues));
      w.Cancel(); end = DateTime.Now.AddSeconds(5); while (DateTime.Now < end && res == null) { Application.DoEvents(); Thread.Sleep(10); }
      Console.WriteLine("res2 " + (res is BaseWorker.WorkerResult r2 ? r2.ErrorString() : res?.ToString()));
    }
  }
}
