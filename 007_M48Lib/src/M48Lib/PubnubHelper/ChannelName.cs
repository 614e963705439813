namespace M48Lib.PubnubHelper
{
	/// <summary>
	/// The channels of one remote session, named after the station's software code, so that the admin
	/// (WorkspaceSync) and the station (PubnubMessenger) built from the same code meet on them.
	/// </summary>
	public class ChannelName
	{
		private readonly string code;

		public ChannelName(string softwareCode) { code = softwareCode + "_"; }

		public string AdminAlive { get { return code + "AdminAlive"; } }
		public string AdminChat { get { return code + "AdminChat"; } }
		public string UserChat { get { return code + "UserChat"; } }
		public string Workspace { get { return code + "Workspace"; } }
		public string WorkspaceAck { get { return code + "WorkspaceAck"; } }
		public string Calibration { get { return code + "Calibration"; } }
		public string CalibrationAck { get { return code + "CalibrationAck"; } }
		public string Measurement { get { return code + "Measurement"; } }
		public string MeasurementAck { get { return code + "MeasurementAck"; } }
		public string ItemsToWrite { get { return code + "ItemsToWrite"; } }
		public string ItemsToWriteAck { get { return code + "ItemsToWriteAck"; } }
		public string RunMainCompleted { get { return code + "RunMainCompleted"; } }
	}
}
