/// <summary>
/// Texts and keys of the remote calibration admin (WorkspaceSync). The keys and the station list
/// channel are the ones the station side (PubnubMessenger) uses, so the two meet.
/// </summary>
internal static class Strings
{
    internal const string PubKey = "YOUR_PUBLISH_KEY";
    internal const string SubKey = "YOUR_SUBSCRIBE_KEY";
    internal const string PubChannel_Connection_Alive = "CONNECT_INFO_CHANNEL";

    internal const string PC_Sensor_Connecting = "Connecting to the station...";
    internal const string PC_Workspace_Sending = "Sending workspace ";
    internal const string PERCENT = "%";
    internal const string PC_Workspace_SendFail = "The workspace could not be sent.";
    internal const string PC_Sensor_Standby = "Waiting for the calibration...";
    internal const string PC_Progress_Mark = ".";
    internal const string PC_Calibration_ReceiveFailPleaseReconnect = "The calibration was not received. Please reconnect.";
    internal const string PC_All_Completed = "Completed.";
    internal const string PC_Measurement_TimeOver = "No measurement received in time.";
    internal const string DM_ItemToWriteSendFail = "The items to write could not be sent.";
}
