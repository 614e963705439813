/*
 * Connects to PubNub on a set of channels derived from the software code and links a local program
 * with a remote admin through them. Incoming messages are routed by channel. Workspace and
 * items-to-write payloads arrive in indexed parts; each part is acknowledged and buffered, and
 * once all have arrived they are rebuilt into an object and raised as an event. Calibration and
 * measurement documents go the other way on background workers, which publish one part at a time
 * and poll an acknowledgement field that the listener fills in. The call order is Connect, then
 * StartCalibration, which on success starts a 3-second timer that raises AdminTimedOut once no
 * alive message has arrived for more than 60 seconds, and finally Disconnect.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using M48Lib.Communication.Data;
using MyApp;
using PubnubApi;
using System.Timers;
using MyApp.Interfaces;
using PubnubHelper = M48Lib.PubnubHelper;

/// <summary>
/// The PubNub listener callback and the BackgroundWorker threads share the ack strings,
/// m_lastAliveTime and the part collections without any locking.
/// </summary>
class PubnubMessenger
{
    //--- Constructor(s):
    public PubnubMessenger(string programCode, string softwareCode)
    {
        m_programCode = programCode;
        m_softwareCode = softwareCode;

        // The watchdog timer is created stopped and is only started by a calibration that
        // completes without error.
        m_timerWorkspaceReceive = new System.Timers.Timer();
        m_timerWorkspaceReceive.Stop();
        m_timerWorkspaceReceive.Interval = 3000;
        m_timerWorkspaceReceive.Elapsed += OnTimerReceived;
    }

    //--- Inner Class(es):
    public class ChatMessageEventArgs : EventArgs
    {
        //--- Property(ies):
        public string Text { get; set; }
        /// <summary>
        /// Set once from the local clock when the chat message is wrapped, not taken from the
        /// message itself.
        /// </summary>
        public DateTime Timestamp { get; private set; }

        //--- Consructor(s):
        public ChatMessageEventArgs(string text)
        {
            Text = text;
            Timestamp = DateTime.Now;
        }
    }
    public class WorkspaceEventArgs : EventArgs
    {
        public MyApp.Workspace Workspace;

        public WorkspaceEventArgs(MyApp.Workspace workspace)
        {
            Workspace = workspace;
        }
    }
    public class ItemsToWriteEventArgs : EventArgs
    {
        public ItemsToWrite ItemsToWrite;

        //--- Consructor(s):
        public ItemsToWriteEventArgs(ItemsToWrite items)
        {
            ItemsToWrite = items;
        }
    }

    //--- Field(s):
    private Pubnub m_pubnub;
    /// <summary>
    /// Built from the software code in Connect and set to null in Disconnect, so any publish before
    /// Connect or after Disconnect has no channel names to use.
    /// </summary>
    private PubnubHelper.ChannelName m_subscribeChannelName;
    private SubscribeCallbackExt m_listener;
    /// <summary>
    /// Post-incremented per connect-info publish, so the first message carries 0, the next 1, and
    /// so on for the lifetime of this instance.
    /// </summary>
    private int m_messageCounter;

    private string m_programCode;
    private string m_softwareCode;

    private System.Timers.Timer m_timerWorkspaceReceive;

    //--- Private string(s):
    private string m_CalibrationAck = "";
    /// <summary>
    /// Written by OnMessageReceived and polled by the send workers, which reset it to an empty
    /// string before each part is published.
    /// </summary>
    private string m_MeasurementAck = "";

    private EventHandler<EventArgs> m_calibrationSent;

    private EventHandler<WorkspaceEventArgs> m_workspaceReceived;

    //--- Private definition(s):
    private PubnubHelper.PartCollection<MyApp.Workspace> m_workspaceCollection;

    /// <summary>
    /// Blocks overlapping StartMeasurement calls; it is cleared only when the measurement worker
    /// completes.
    /// </summary>
    private bool m_measurementBusy = false;

    private EventHandler<EventArgs> m_adminTimedOut;

    private EventHandler<EventArgs> m_writeTypeReceiving;

    private EventHandler<ItemsToWriteEventArgs> m_writeTypesReceived;

    //--- Private definition(s):
    private PubnubHelper.PartCollection<ItemsToWrite> m_writeTypeCollection;

    private EventHandler<EventArgs> m_workspaceStarted;

    //--- Private definition(s):
    private DateTime m_lastAliveTime = DateTime.Now;

    //--- Property(ies):
    public bool IsConnected { get; private set; }
    /// <summary>
    /// Set true once the subscribe call has been executed, which is separate from IsConnected.
    /// </summary>
    public bool IsSubscribed { get; private set; }
    /// <summary>
    /// Becomes true when any workspace part arrives and is reset only by Disconnect.
    /// </summary>
    public bool IsAdminOnline { get; private set; }
    /// <summary>
    /// Taken from the latest alive message and reset to an empty string on Disconnect.
    /// </summary>
    public string CurrentPageKey { get; private set; }

    //--- Event definition(s):
    public event EventHandler<ChatMessageEventArgs> ChatReceived;

    //--- Method(s):
    public void Connect()
    {
        // IsConnected stays false here and becomes true only after a successful calibration send.
        IsConnected = false;
        m_measurementBusy = false;
        m_subscribeChannelName = new PubnubHelper.ChannelName(m_softwareCode);

        try
        {
            m_pubnub = new Pubnub(new PNConfiguration()
            {
                SubscribeKey = "YOUR_SUBSCRIBE_KEY",
                PublishKey = "YOUR_PUBLISH_KEY"
            });
        }
        catch (Exception ex)
        {
            System.Windows.Forms.MessageBox.Show(ex.Message);
        }

        //--- Add listener:
        m_listener = new SubscribeCallbackExt(
            OnMessageReceived,
            (p, e) => { },
            (p, s) => { });
        // The listener is attached before subscribing, so messages arriving right after Execute
        // reach OnMessageReceived.
        m_pubnub.AddListener(m_listener);

        //--- Subscribe to share channel:
        m_pubnub.Subscribe<string>()
            .Channels(new string[] {
                m_subscribeChannelName.Workspace,

                //--- Reply of Write Types complete:
                m_subscribeChannelName.CalibrationAck,
                m_subscribeChannelName.MeasurementAck,

                //--- Admin is now alive:
                m_subscribeChannelName.AdminAlive,

                //--- Admin chat message:
                m_subscribeChannelName.AdminChat,

                m_subscribeChannelName.ItemsToWrite
            })
            .Execute();

        // Set right after Execute is called, without waiting for a subscribe status callback.
        IsSubscribed = true;
    }
    public void PublishConnectInfo(string firmwareVersion, int baseCode)
    {
        try
        {
            PubnubHelper.ConnectInfo info = new PubnubHelper.ConnectInfo();
            info.ProgramSelector = m_programCode;
            info.FirmwareVersion = firmwareVersion;
            info.SoftwareCode = m_softwareCode;
            info.MessageCounter = m_messageCounter++;
            info.BaseCode = baseCode;

            // Publishes fire-and-forget with an empty callback, so a failed publish is not
            // reported.
            m_pubnub.Publish().Message(info).Channel("CONNECT_INFO_CHANNEL").Async(new PNPublishResultExt(
                (result, status) => { }));
        }
        catch (Exception ex)
        {
            System.Windows.Forms.MessageBox.Show(ex.Message);
        }
    }
    public void Disconnect(M48Lib.Communication.Workers.BaseWorker.WorkerResult workerResult)
    {
        m_timerWorkspaceReceive.Stop();
        // The run result is published before the client is nulled further down, so this call must
        // stay ahead of the teardown.
        m_pubnub.Publish().Message(workerResult).Channel(m_subscribeChannelName.RunMainCompleted).Async(new PNPublishResultExt(
            (result, status) => { }));


        string pageKey = "";
        m_pubnub.RemoveListener(m_listener);
        // Mirrors the six channels subscribed in Connect.
        m_pubnub.Unsubscribe<string>().Channels(new string[] {
                m_subscribeChannelName.Workspace,

                //--- Reply of Write Types complete:
                m_subscribeChannelName.CalibrationAck,
                m_subscribeChannelName.MeasurementAck,

                //--- Admin is now alive:
                m_subscribeChannelName.AdminAlive,

                //--- Admin chat message:
                m_subscribeChannelName.AdminChat,

                m_subscribeChannelName.ItemsToWrite
            })
            .Execute();

        m_pubnub = null;
        m_subscribeChannelName = null;

        IsConnected = false;
        IsSubscribed = false;
        IsAdminOnline = false;
        // pageKey is always empty, so disconnecting clears the page key.
        CurrentPageKey = pageKey;
    }
    private void OnMessageReceived(Pubnub pubnub, PNMessageResult<object> result)
    {
        // Routes on the channel name; each matching branch returns, and anything that matches no
        // channel is ignored.
        string message = result.Message.ToString();

        //--- Workspace part:
        if (result.Channel == m_subscribeChannelName.Workspace)
        {
            PubnubHelper.Part part = m_pubnub.JsonPluggableLibrary.DeserializeToObject<PubnubHelper.Part>(message);
            OnWorkspaceReceived(part);
            // Receiving workspace data is treated as proof that the admin is online.
            IsAdminOnline = true;
            return;
        }

        //--- Acknowledge messages:
        if (result.Channel == m_subscribeChannelName.CalibrationAck)
        {
            m_CalibrationAck = message;
            return;
        }
        if (result.Channel == m_subscribeChannelName.MeasurementAck)
        {
            m_MeasurementAck = message;
            return;
        }

        //--- Alive message:
        if (result.Channel == m_subscribeChannelName.AdminAlive)
        {
            // An alive message both updates the page key and refreshes the timestamp checked by
            // the watchdog timer.
            CurrentPageKey = m_pubnub.JsonPluggableLibrary.DeserializeToObject<PubnubHelper.AliveMessage>(message).CurrentPageKey;
            m_lastAliveTime = DateTime.Now;
            return;
        }

        //--- Items to write part:
        if (result.Channel == m_subscribeChannelName.ItemsToWrite)
        {
            OnItemsToWriteReceived(m_pubnub.JsonPluggableLibrary.DeserializeToObject<PubnubHelper.Part>(message));
            return;
        }

        //--- Admin chat message:
        if (result.Channel == m_subscribeChannelName.AdminChat)
            ChatReceived?.Invoke(this, new ChatMessageEventArgs(message));
    }
    //--- Workspace:
    private void OnWorkspaceReceived(PubnubHelper.Part part)
    {
        // A part that fails to deserialize to null is dropped without an acknowledgement.
        if (part == null) return;

        // Index 0 starts a new transfer, which discards any partly collected workspace.
        if (part.Index == 0)
        {
            //--- Indiate, we're busy:
            m_workspaceStarted?.Invoke(this, new EventArgs());
            //--- Initial:
            m_workspaceCollection = new PubnubHelper.PartCollection<MyApp.Workspace>();
        }

        //--- Send acknowledge message:
        m_pubnub.Publish()
            .Message(string.Format("{0}{1}", "OK", part.Index))
            .Channel(m_subscribeChannelName.WorkspaceAck)
            .Async(new PNPublishResultExt(
                (result, status) => { }));

        //--- Put piece into part colection:
        m_workspaceCollection.Add(part);

        //--- If we have all collection is finished:
        if (m_workspaceCollection.Count == part.Total)
        {
            // Worked example: with Total 3, parts 0, 1 and 2 are each acknowledged as OK0, OK1 and
            // OK2, and the third Add brings Count to 3, which triggers the rebuild.
            MyApp.Workspace workspace = (MyApp.Workspace)m_workspaceCollection.BuildObject();

            //--- We have workspace:
            m_workspaceReceived?.Invoke(this, new WorkspaceEventArgs(workspace));
        }
    }

    //--- Send ROMs:
    public void StartCalibration(MyApp.Calibration2.Document documents)
    {
        // Each call creates a new worker and there is no busy guard here, unlike StartMeasurement.
        var m = new BackgroundWorker();
        m.DoWork += SentCalibrations;
        m.RunWorkerCompleted += OnSentCalibrationCompleted;
        m.RunWorkerAsync(documents);
    }

    public void StartMeasurement(MyApp.MeasurementValue.Document documents)
    {
        //--- Check.
        if (m_measurementBusy)
            return;

        // Set before the worker starts, so a second call arriving in the meantime returns at the
        // check above.
        m_measurementBusy = true;

        //--- Initial:
        var m = new BackgroundWorker();
        m.DoWork += SendMeasurements;
        m.RunWorkerCompleted += OnSendMeasurementCompleted;
        m.RunWorkerAsync(documents);
    }

    /// <summary>
    /// The handler is kept in a private delegate and combined by hand, so the timer callback can
    /// invoke it directly.
    /// </summary>
    public event EventHandler<EventArgs> AdminTimedOut
    {
        add { m_adminTimedOut = (EventHandler<EventArgs>)Delegate.Combine(m_adminTimedOut, value); }
        remove { m_adminTimedOut = (EventHandler<EventArgs>)Delegate.Remove(m_adminTimedOut, value); }
    }

    /// <summary>
    /// Checks whether the admin has stopped responding.
    /// </summary>
    private void OnTimerReceived(object sender, ElapsedEventArgs e)
    {
        //--- Check:
        DateTime now = DateTime.Now;
        // The timer fires every 3 s, so once the last alive message is more than 60 s old the
        // admin is reported at the next tick and the timer stops, giving a single notification.
        if (now.Subtract(m_lastAliveTime).TotalSeconds > 60)
        {
            m_timerWorkspaceReceive.Stop();

            //--- We have error:
            if (m_adminTimedOut != null)
                m_adminTimedOut(this, new EventArgs());
        }
    }

    public event EventHandler<EventArgs> ItemsToWriteStarted
    {
        add { m_writeTypeReceiving = (EventHandler<EventArgs>)Delegate.Combine(m_writeTypeReceiving, value); }
        remove { m_writeTypeReceiving = (EventHandler<EventArgs>)Delegate.Remove(m_writeTypeReceiving, value); }
    }
    private void OnItemsToWriteReceived(PubnubHelper.Part part)
    {
        if (part == null) return;

        if (part.Index == 0)
        {
            //--- Indiate, we're busy:
            m_writeTypeReceiving?.Invoke(this, new EventArgs());
            //--- Initial:
            m_writeTypeCollection = new PubnubHelper.PartCollection<ItemsToWrite>();
        }

        //--- Send acknowledge message:
        m_pubnub.Publish()
            .Message(string.Format("{0}{1}", "OK", part.Index))
            .Channel(m_subscribeChannelName.ItemsToWriteAck)
            .Async(new PNPublishResultExt(
                (result, status) => { }));

        //--- Put piece into part colection:
        m_writeTypeCollection.Add(part);

        //--- If we have all collection is finished:
        if (m_writeTypeCollection.Count == part.Total)
        {
            ItemsToWrite items = (ItemsToWrite)m_writeTypeCollection.BuildObject();

            //--- We have items to write:
            m_writeTypesReceived?.Invoke(this, new ItemsToWriteEventArgs(items));
        }
    }
    public event EventHandler<WorkspaceEventArgs> WorkspaceReceived
    {
        add { m_workspaceReceived = (EventHandler<WorkspaceEventArgs>)Delegate.Combine(m_workspaceReceived, value); }
        remove { m_workspaceReceived = (EventHandler<WorkspaceEventArgs>)Delegate.Remove(m_workspaceReceived, value); }
    }
    public event EventHandler<EventArgs> CalibrationCompleted
    {
        add { m_calibrationSent = (EventHandler<EventArgs>)Delegate.Combine(m_calibrationSent, value); }
        remove { m_calibrationSent = (EventHandler<EventArgs>)Delegate.Remove(m_calibrationSent, value); }
    }

    private void OnSentCalibrationCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
        // SentCalibrations stores true on failure, so any failed part skips IsConnected, the
        // completion event and the watchdog start.
        bool hasError = (bool)e.Result;
        if (hasError)
            return;

        IsConnected = true;

        //--- Update display:
        m_calibrationSent?.Invoke(this, new EventArgs());
        // The watchdog starts only here, after every calibration part has been acknowledged.
        m_timerWorkspaceReceive.Start();
    }
    private void SentCalibrations(object sender, DoWorkEventArgs e)
    {
        bool hasError = false;

        // The document is split into parts by the collection, and each part is sent and must be
        // acknowledged before the next one is sent.
        foreach (PubnubHelper.Part part in new PubnubHelper.PartCollection<MyApp.Calibration2.Document>(e.Argument as MyApp.Calibration2.Document))
        {
            // The ack is cleared first so that the previous part's reply cannot satisfy the wait
            // for this one.
            m_CalibrationAck = "";
            //--- Send calibration definition:
            m_pubnub.Publish().Message(part).Channel(m_subscribeChannelName.Calibration).Async(
                    new PNPublishResultExt(
                        (result, status) => { }));

            //--- Wait for reply:
            int tryOut = 600;
            // The pre-decrement allows at most 599 sleeps of 50 ms, about 30 s; a matching ack
            // such as OK4 for part 4 short-circuits the condition before the decrement, so tryOut
            // stays above 0.
            while (m_CalibrationAck != "OK" + part.Index && (--tryOut) > 0)
                Thread.Sleep(50);

            //--- Check:
            if (tryOut == 0)
            {
                //--- Error for first:
                m_lastAliveTime = new DateTime(1970, 1, 1);
                // Backdating the alive time to 1970 makes the next timer tick, if the timer is
                // running, see more than 60 s and raise AdminTimedOut.
                hasError = true;

                break;
            }
            else
                m_lastAliveTime = DateTime.Now;
        }

        // True means a part timed out.
        e.Result = hasError;
    }
    private void OnSendMeasurementCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
        // Only the busy flag is cleared; the worker's result is not read.
        m_measurementBusy = false;
    }

    private void SendMeasurements(object sender, DoWorkEventArgs e)
    {
        bool hasError = false;
        foreach (PubnubHelper.Part part in new PubnubHelper.PartCollection<MyApp.MeasurementValue.Document>(e.Argument as MyApp.MeasurementValue.Document))
        {
            m_MeasurementAck = "";

            //--- Send commmond code:
            m_pubnub.Publish().Message(part).Channel(m_subscribeChannelName.Measurement).Async(
                    new PNPublishResultExt(
                        (result, status) => { }));

            //--- Get reply:
            //--- Wait for ACK...
            int tryOut = 50;
            // Allows at most 49 rounds, and the ack is checked before each 600 ms sleep, so the
            // total wait is about 29.4 s; only when no ack arrives does the loop run tryOut down
            // to 0.
            while ((--tryOut) > 0)
            {
                // Matching needs the exact form OK plus the part index, for example OK2 for part
                // 2.
                if (m_MeasurementAck != "" && m_MeasurementAck == "OK" + part.Index)
                    break;
                Thread.Sleep(600);
            }

            //--- Check:
            if (tryOut == 0)
            {
                //--- Error for first:
                m_lastAliveTime = new DateTime(1970, 1, 1);
                hasError = true;

                break;
            }
            else
                m_lastAliveTime = DateTime.Now;
        }

        // The result here is true on success, which is the opposite sense to the calibration
        // worker's result.
        e.Result = !hasError;
    }


    public event EventHandler<ItemsToWriteEventArgs> ItemsToWriteReceived
    {
        add { m_writeTypesReceived = (EventHandler<ItemsToWriteEventArgs>)Delegate.Combine(m_writeTypesReceived, value); }
        remove { m_writeTypesReceived = (EventHandler<ItemsToWriteEventArgs>)Delegate.Remove(m_writeTypesReceived, value); }
    }

    public event EventHandler<EventArgs> WorkspaceStarted
    {
        add { m_workspaceStarted = (EventHandler<EventArgs>)Delegate.Combine(m_workspaceStarted, value); }
        remove { m_workspaceStarted = (EventHandler<EventArgs>)Delegate.Remove(m_workspaceStarted, value); }
    }

    /// <summary>
    /// Chat is sent on the user channel, while incoming admin chat arrives on the separate
    /// AdminChat channel.
    /// </summary>
    public void SendChatMessage(string message)
    {
        m_pubnub.Publish().Message(message).Channel(m_subscribeChannelName.UserChat).Async(new PNPublishResultExt(
            (result, status) => { }));
    }
}
