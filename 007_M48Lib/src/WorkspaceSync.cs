/*
 * Runs a PubNub session between this program and a remote client chosen from the ones that
 * announce themselves on the alive channel. Once a remote is picked, a background thread sends a
 * workspace in acknowledged parts and then waits for calibration parts; later, measurement parts,
 * items-to-write parts, chat and a final worker result travel on per-session channels. The PubNub
 * callback and the background threads share ack strings, counters and _PubnubChannelName: the
 * callback writes them and the threads poll them, and a null channel name means no session is
 * active. A Windows Forms timer prunes stale remotes, publishes alive messages and counts down the
 * measurement timeout. StartSubscribe must run before any other call that uses _pn, and
 * CleanConnection ends each session.
 */
using Newtonsoft.Json;
using System;
using System.Linq;
using System.Windows.Forms;
using M48Lib.Communication.Workers;
using M48Lib.PubnubHelper;
using MyApp;
using MyApp.Interfaces;
using PubnubApi;
using M48Lib.Communication.Data;

internal class WorkspaceSync
{
    /// <summary>
    /// Builds the spinner text shown while measurement parts arrive; count 0 to 8 picks a glyph,
    /// and 9 to 36 fall to the default glyph.
    /// </summary>
    private class StatusTextBuilder
    {
        private const String CONNECTED = @"Connected";
        private int count = 0;
/// <summary>
/// 연결문자를 만든다
/// </summary>
/// <returns>연결 문자 리턴</returns>
        public string BuildStatusText()
        {
            // The text starts with "[" and gets exactly one glyph appended, for example "[◓" when
            // count is 1.
            string sResult = "[";
            switch (count)
            {
                case 0: sResult += @"◐"; break;
                case 1: sResult += @"◓"; break;
                case 2: sResult += @"◑"; break;
                case 3: sResult += @"◒"; break;
                case 4: sResult += @"◐"; break;
                case 5: sResult += @"◓"; break;
                case 6: sResult += @"◑"; break;
                case 7: sResult += @"◒"; break;
                case 8: sResult += @"◐"; break;
                default: sResult += @"◐"; break;
            }
            // After 36 the counter wraps to 1, not 0, so case 0 is only reached on the first call
            // after a new builder is made.
            if (count == 36) count = 1; else count += 1;
            return sResult;
        }
    }
    
    /// <summary>
    /// 진행상태 문자를 전달하는 클래스이다
    /// </summary>
    public class StatusEventArgs : EventArgs
    {
        string _StatusText;
        /// <summary>
        /// 연결상태 
        /// </summary>
        public String StatusText
        {
            get { return _StatusText; }
            set { _StatusText = value; }
        }

        /// <summary>
        /// Carries one progress line, such as a percentage or a growing ack message, to
        /// StatusChanged.
        /// </summary>
        public StatusEventArgs(string v)
        {
            StatusText = v;
        }
    }

    /// <summary>
    /// 캘리브레이션 문서를 전달하는 클래스
    /// </summary>
    public class DocumentReceivedArgs : EventArgs
    {
        MyApp.Calibration2.Document _Document;
        public MyApp.Calibration2.Document Document
        {
            get { return _Document; }
            set { _Document = value; }
        }

        public DocumentReceivedArgs(MyApp.Calibration2.Document doc)
        {
            Document = doc;
        }
    }    

    /// <summary>
    /// 운영자 대화를 전달하는 클래스
    /// </summary>
    public class LogEventArgs : EventArgs
    {
        private string _Text;
        /// <summary>
        /// 전달받은 문자
        /// </summary>
        public string Text
        {
            get { return _Text; }
            set { _Text = value; }
        }

        private DateTime _TimeStamp;
        /// <summary>
        /// 수신시각
        /// </summary>
        public DateTime Timestamp
        {
            get { return _TimeStamp; }
            private set { _TimeStamp = value; }
        }

        /// <summary>
        /// The timestamp is the local time when the chat line is handed to this object, not any
        /// time sent by the remote.
        /// </summary>
        public LogEventArgs(string v)
        {
            Text = v;
            Timestamp = DateTime.Now;
        }
    }

    /// <summary>
    /// 아이템을 쓰기위한 클래스
    /// </summary>
    public class ItemsToWriteReceivedArgs : EventArgs
    {
        ItemsToWrite _ItemsToWrite;
        public ItemsToWrite Items
        {
            get { return _ItemsToWrite; }
            set { _ItemsToWrite = value; }
        }

        /// <summary>
        /// Holds the same ItemsToWrite instance that was sent, raised once every part has been
        /// acknowledged.
        /// </summary>
        public ItemsToWriteReceivedArgs(ItemsToWrite items)
        {
            Items = items;
        }
    }


    /// <summary>
    /// 측정값을 전달해주는 클래스
    /// </summary>
    public class MeasurementReceivedArgs : EventArgs
    {
        MyApp.MeasurementValue.Document _MeasurementValue;
        public MyApp.MeasurementValue.Document Measurement
        {
            get { return _MeasurementValue; }
            set { _MeasurementValue = value; }
        }

        public MeasurementReceivedArgs(MyApp.MeasurementValue.Document doc)
        {
            Measurement = doc;
        }
    }  

    /// <summary>
    /// 측정완료시에 메인프로그램에서 보내는 메시지를 전달하는 클래스
    /// </summary>
    public class WorkerCompletedArgs : EventArgs
    {
        BaseWorker.WorkerResult _RunMainCompleted;
        public BaseWorker.WorkerResult Result
        {
            get { return _RunMainCompleted; }
            set { _RunMainCompleted = value; }
        }

        /// <summary>
        /// Used when the remote reports its own result on the RunMainCompleted channel.
        /// </summary>
        public WorkerCompletedArgs(BaseWorker.WorkerResult r)
        {
            Result = r;
        }
        /// <summary>
        /// Used by ReportError: the error text is wrapped in a Canceled result, so local failures
        /// and remote results reach WorkerCompleted the same way.
        /// </summary>
        public WorkerCompletedArgs(string result = "")
        {            
            BaseWorker.WorkerResult r = new BaseWorker.WorkerResult
                (BaseWorker.WorkerResult.ProcType.Canceled, result);
            this.Result = r;
        }
    }
    //-------------------------------
    //
    Pubnub _pn;
    /// <summary>
    /// Non-null only while a session is open; CleanConnection sets it back to null, which stops
    /// alive publishing and makes the background wait loops stop.
    /// </summary>
    ChannelName _PubnubChannelName;
    /// <summary>
    /// Filled by alive-channel messages and pruned on each timer tick; it is shared with the UI
    /// through ConnectInfos.
    /// </summary>
    readonly ConnectInfoCollection _CurrentConnectInfoCollection = 
        new ConnectInfoCollection();
    /// <summary>
    /// WorkerManager프로그램에서 보이는 Item선택관련 콤보박스 항목을 리턴한다
    /// </summary>
    public ConnectInfoCollection ConnectInfos
    {
        get
        {
            return _CurrentConnectInfoCollection;
        }
    }

    /// <summary>
    /// Receiving buffers; the calibration one is recreated for each workspace send, and the
    /// measurement one is recreated whenever a part with index 0 arrives.
    /// </summary>
    PartCollection<MyApp.Calibration2.Document> RecCalPartCollection;
    PartCollection<MyApp.MeasurementValue.Document> RecMeasurementValuePartCollection;

    StatusTextBuilder ConState;
    /// <summary>
    /// The same AliveMessage instance is published on every alive tick, so changes made through
    /// SetCurrentPageKey are carried by later alive messages.
    /// </summary>
    AliveMessage AM;


    /// <summary>
    /// TotalCnt stays -1 until the first calibration part reports its total. The two ack strings
    /// hold the last raw text seen on their ack channels, and AckMsg is the calibration progress
    /// text that grows by one mark per part.
    /// </summary>
    int TotalCnt = -1;
    string WorkExistAck = "";
    string ItemsToWManAck = "";
    string AckMsg = "";
    bool _Busy = false;
    System.Windows.Forms.Timer tmr;

    /// <summary>
    /// Counts ticks down between alive publishes: with ALIVE_FACTOR 2 and a 1000 ms interval, one
    /// publish goes out every third tick.
    /// </summary>
    int AliveIntervalCnt;
    const int ALIVE_FACTOR = 2;

    /// <summary>
    /// -1 means no timeout is armed; each measurement part sets it to WAIT_COUNT, and the timer
    /// reports a timeout once it has counted down to 0.
    /// </summary>
    int MessageTimeOverCount = -1;
    const int WAIT_COUNT = 20;


    /// <summary>
    /// Lock Step 컨트롤요구
    /// </summary>
    public bool IsBusy
    {
        get { return _Busy; }
        set { _Busy = value; }
    }




    /// <summary>
    /// Pubnub객체를 생성한다
    /// </summary>
    /// <param name="name">로컬 객체의 이름</param>
    public WorkspaceSync(string name)
    {        
        ConState = new StatusTextBuilder();
        TotalCnt = -1;
        AckMsg = "";
        WorkExistAck = "";
        ItemsToWManAck = "";
        MessageTimeOverCount = -1;
        AM = new AliveMessage(name);
        tmr = new System.Windows.Forms.Timer();
        // ALIVE_FACTOR is a non-zero constant, so the timer starts enabled at construction.
        tmr.Enabled = ALIVE_FACTOR != 0;
        tmr.Interval = 1000;
        tmr.Tick += new EventHandler(IntervallTimer_Tick);
    }

#region 연결관련
    /// <summary>
    /// ConnectInfoCollection의 항목을 최신으로 유지한다
    /// 항목이 추가되면 ConnectionChanged 이벤트를 발생시킨다
    /// </summary>  
    public event EventHandler<EventArgs> ConnectionChanged;


/// <summary>
/// PUBNUB에 연결한다
/// </summary>
    public void StartSubscribe()
    {
        // Starts each subscription with an empty remote list; entries come back only as new alive
        // messages arrive.
        ConnectInfos.Clear();
        // _pn is created only here, so the session methods and the timer's alive publish need
        // StartSubscribe to have run first.
        _pn = new Pubnub(new PNConfiguration
        {
            SubscribeKey = Strings.SubKey,
            PublishKey = Strings.PubKey
        });
        _pn.AddListener(new SubscribeCallbackExt(
            (pubnubObj, message) =>
            {
                BuildConnectInfoCollection(pubnubObj, message);
            },
            (o, result) => { },
            (o, status) => { }
            )
        );
        _pn.Subscribe<string>()
            .Channels(new string[]{
                Strings.PubChannel_Connection_Alive
            }).Execute();
    }

    /// <summary>
    /// PUBNUB 연결을 종료한다
    /// </summary>
    public void Unsubscribe()
    {
        _pn.Unsubscribe<string>()
            .Channels(new string[] { 
                Strings.PubChannel_Connection_Alive
            }).Execute();
        // Runs one tick at once, so pruning and its ConnectionChanged notice happen now rather
        // than on the next timer tick.
        ConnectInfos.Clear();
        IntervallTimer_Tick(null, null);
    }

    /// <summary>
    /// 생존 메시지에 실을 현재 페이지 키를 지정한다
    /// </summary>
    /// <param name="key">현재 페이지 키</param>
    public void SetCurrentPageKey(string key)
    {
        AM.CurrentPageKey = key;
    }



    /// <summary>
    /// 진행상태를 알린다
    /// </summary>
    public event EventHandler<StatusEventArgs> StatusChanged;
    /// <summary>
    /// 항목에서 선택된 관리클라이언트측과 연결한다
    /// </summary>
    /// <param name="selected">콤보박스에서 선택된 항목</param> 
    public bool TryStartWorkspace(string selected, MyApp.Workspace ws)
    {
        // Three checks, each shown to the user with false returned: the remote must be in the
        // list, a global workspace state must exist, and the remote's trimmed firmware version
        // must start with the workspace's expected version.
        ConnectInfo ci = ConnectInfos.SearchFromMenuText(selected);
        if (ci == null)
        {
            AppContext.ShowError("연결대상을 찾을 수 없습니다");
            return false;
        }
        if (AppContext.GlobalState == null)
        {
            AppContext.ShowError("워크스페이스가 없습니다");
            return false;
        }
        if (!ci.FirmwareVersion.Trim().StartsWith(ws.ExpectedFirmwareVersion))
        {
            AppContext.ShowError("펌웨어 버전이 일치하지 않습니다");
            return false;
        }
        IsBusy = true;

        // Channel names are built from the remote's software code, and the send runs on a new
        // thread so the UI thread stays free while this method returns true.
        _PubnubChannelName = new ChannelName(ci.SoftwareCode);
        new System.Threading.Thread(() => TransmitFirstPartAndReceiveRemainingParts(ws)).Start();
        return true;
    }
    SubscribeCallbackExt currentPubnubCallback;
    /// <summary>
    /// Session thread: subscribes the per-session channels, publishes each workspace part and polls
    /// for its ack, then waits for the calibration document and raises DocumentReceived. Any
    /// timeout goes through ReportError, which ends the session.
    /// </summary>
    private void TransmitFirstPartAndReceiveRemainingParts(MyApp.Workspace ws)
    {
        // A session that the remote's result has already ended (HandleWorkerResult clears the
        // channel name) is left without a second result.
        ChannelName session = _PubnubChannelName;
        if (StatusChanged != null)
        {
            StatusChanged(this, new StatusEventArgs(Strings.PC_Sensor_Connecting));
        }
        //1)구독시작
        currentPubnubCallback = new SubscribeCallbackExt(
            (pubnubObj, message) =>
            {
                DoWorkWithReceivedMessage(pubnubObj, message);
            },
            (o, result) => { },
            (o, status) => { }
            );

        // This listener is kept in a field so CleanConnection can remove it while the alive
        // listener stays attached.
        _pn.AddListener(currentPubnubCallback);

        _pn.Subscribe<string>()
            .Channels(new string[]{
                    _PubnubChannelName.WorkspaceAck,
                    _PubnubChannelName.Calibration,
                    _PubnubChannelName.Measurement,
                    _PubnubChannelName.ItemsToWriteAck,
                    _PubnubChannelName.RunMainCompleted,
                    _PubnubChannelName.UserChat
            }).Execute();
        //2)발행시작
        //WorkSpace정보를 보낸다
        PartCollection<MyApp.Workspace> sendPartCollectionOfWorkspace =
                new PartCollection<MyApp.Workspace>(ws);
        //캘리브레이션파일을 받을 준비
        // This is ready before the first ack, as the remote may send its first calibration part
        // right after it acknowledges the last workspace part.
        TotalCnt = -1;
        AckMsg = @"응답파일";
        RecCalPartCollection = new PartCollection<MyApp.Calibration2.Document>();
        int progress = 0;
        foreach (Part part in sendPartCollectionOfWorkspace)
        {
            WorkExistAck = "";
            //
            _pn.Publish()
                .Message(part)
                .Channel(_PubnubChannelName.Workspace)
                .Async(new PNPublishResultExt((result, status) => { }));

            progress += 1;

            // Progress is counted at publish time, before the ack; for example, part 2 of 3 shows
            // 66.7 percent.
            float wait = (float)progress / (float)sendPartCollectionOfWorkspace.Count;
            string state = Strings.PC_Workspace_Sending +
                (wait * 100.0).ToString(@"#0.0") + Strings.PERCENT;
            if (StatusChanged != null) StatusChanged(this, new StatusEventArgs(state));
            // Each part gets about 500 polls of 24 ms, roughly 12 seconds. On timeout the
            // post-decrement leaves count at -1, while an ack received in time leaves it at 0 or
            // more.
            int count = 500;
            // The remote must echo exactly "OK" plus the part index on the WorkspaceAck
            // channel.
            while (WorkExistAck != "OK" + part.Index)
            {
                if (count-- <= 0) break;
                System.Threading.Thread.Sleep(24);
            }
            if (count < 0)
            {
                ReportError(Strings.PC_Workspace_SendFail);
                return;
            }


            // WorkspaceReady is raised only once, after the part with index 0 has been
            // acknowledged.
            if (part.Index == 0)
            {
                if (WorkspaceReady != null)
                    WorkspaceReady(this, new EventArgs());
            }
        }

        if (StatusChanged != null)
        {
            StatusChanged(this, new StatusEventArgs(Strings.PC_Sensor_Standby));
        }
        // A fresh builder restarts the spinner for the measurement phase.
        ConState = new StatusTextBuilder();
        // The budget is shared: both calibration waits below draw on the same 500 polls, about 12
        // seconds in total.
        int sendIntervalCount = 500;
        while (TotalCnt == -1)
        {
            // If the session has ended or been replaced, the thread exits without reporting, so
            // the same session does not produce a second WorkerCompleted.
            if (_PubnubChannelName != session) return;
            if (sendIntervalCount-- == 0)
            {
                ReportError(Strings.PC_Calibration_ReceiveFailPleaseReconnect);
                return;
            }
            System.Threading.Thread.Sleep(24);
        }
        // TotalCnt is set from the latest part, so the wait ends once the number of received parts
        // reaches that total.
        while (RecCalPartCollection.Count < TotalCnt)
        {
            if (_PubnubChannelName != session) return;
            if (sendIntervalCount-- == 0)
            {
                ReportError(Strings.PC_Calibration_ReceiveFailPleaseReconnect);
                return;
            }
            System.Threading.Thread.Sleep(24);
        }
        if (StatusChanged != null)
            StatusChanged(this, new StatusEventArgs(Strings.PC_All_Completed));

        // The parts are joined back into one calibration document, which is handed to
        // DocumentReceived listeners.
        MyApp.Calibration2.Document adoc = (MyApp.Calibration2.Document)RecCalPartCollection.BuildObject();
        if (DocumentReceived != null)
            DocumentReceived(this, new DocumentReceivedArgs(adoc));
    }

    /// <summary>
    /// Sends the items part by part in the same ack-polling way as the workspace, then raises
    /// ItemsToWriteReceived with the original object.
    /// </summary>
    private void TransmitItemsToWrite(ItemsToWrite itms)
    {
        //ItemsToWrite를 전송한다
        PartCollection<ItemsToWrite> sendPartCollectionOfItemsToWrite = 
            new PartCollection<ItemsToWrite>(itms);
        foreach (Part part in sendPartCollectionOfItemsToWrite)
        {
            this.ItemsToWManAck = "";
            _pn.Publish()
                .Message(part)
                .Channel(_PubnubChannelName.ItemsToWrite)
                .Async(new PNPublishResultExt((result, status) => { }));

            // A timeout here ends the whole session through ReportError, not just this transfer.
            int timeOut = 500;
            while (this.ItemsToWManAck != "OK" + part.Index)
            {
                if (timeOut-- <= 0) break;
                System.Threading.Thread.Sleep(24);
            }
            if (timeOut < 0)
            {
                ReportError(Strings.DM_ItemToWriteSendFail);
                return;
            }
        }
        if (ItemsToWriteReceived != null)
        {
            ItemsToWriteReceived(this, new ItemsToWriteReceivedArgs(itms));
        }
    }

    


#endregion

#region 측정값을 받는 핸들러

    /// <summary>
    /// 캘리브레이션정보를 받아 처리하는 핸들러
    /// </summary>
    public event EventHandler<DocumentReceivedArgs> DocumentReceived;

    /// <summary>
    /// 아이템 전송이 끝났음을 알리는 핸들러
    /// </summary>
    public event EventHandler<ItemsToWriteReceivedArgs> ItemsToWriteReceived;
    /// <summary>
    /// 측정값을 수신 할 핸들러
    /// </summary>
    public event EventHandler<MeasurementReceivedArgs> MeasurementReceived;

    /// <summary>
    /// 운영자 메시지를 받아 처리하는 핸들러
    /// </summary>
    public event EventHandler<LogEventArgs> LogMessage;

    /// <summary>
    /// 측정완료시에 메인프로그램에서 보내는 메시지를 받아 처리하는 핸들러
    /// </summary>
    public event EventHandler<WorkerCompletedArgs> WorkerCompleted;

    /// <summary>
    /// Workspace문서의 전송이 완료되었음을 전달한다
    /// </summary>
    public event EventHandler WorkspaceReady;

#endregion   
    
#region 전송

    /// <summary>
    /// 캘리브레이션 문서 조각을 받는다
    /// </summary>
    /// <param name="p">수신한 조각</param>
    private void R_CalDocPart(Part p)
    {
        // Undecodable messages arrive as null and are dropped without an ack.
        if (p == null) return;
        // The status shows the text before this part's mark is added, so the first part shows the
        // bare ack message.
        if (StatusChanged != null)
            StatusChanged(this, new StatusEventArgs(AckMsg));
        AckMsg += Strings.PC_Progress_Mark;
        //
        TotalCnt = p.Total;
        RecCalPartCollection.Add(p);
        // The ack text is "OK" plus the part index, the same shape this side expects for its own
        // sent parts.
        _pn.Publish()
            .Message("OK" + p.Index)
            .Channel(_PubnubChannelName.CalibrationAck)
            .Async(new PNPublishResultExt((result, status) => { }));
    }

    /// <summary>
    /// 아이템을 작성하도록 전송한다
    /// </summary>
    /// <param name="itemsToWrite"></param>
    public void StartItemsToWrite(ItemsToWrite itemsToWrite)
    {
        // An empty collection sends nothing and raises no event.
        if (itemsToWrite.Count() <= 0)
        {
            return;
        }
        //측정정보를 전송한다
        new System.Threading.Thread(() => TransmitItemsToWrite(itemsToWrite)).Start();
    }

    private void T_MeasurementValueDoc(Part p)
    {
        if (p == null)
            return;

        // Every measurement part re-arms the timeout, so the timer reports a timeout only after
        // about 20 silent ticks.
        MessageTimeOverCount = WAIT_COUNT;

        if (p.Index == 0) RecMeasurementValuePartCollection = new PartCollection<MyApp.MeasurementValue.Document>();

        if (StatusChanged != null)
        {
            StatusChanged(this, new StatusEventArgs(ConState.BuildStatusText()));
        }

        RecMeasurementValuePartCollection.Add(p);

        // The ack goes out before the parts are assembled, so the remote can continue while the
        // document is built.
        _pn.Publish()
            .Message("OK" + p.Index)
            .Channel(_PubnubChannelName.MeasurementAck)
            .Async(new PNPublishResultExt((result, status) => { }));

        // Completion is judged by count: for example, with a total of 3 the document is built
        // after the third part is added.
        if (RecMeasurementValuePartCollection.Count == p.Total)
        {
            MyApp.MeasurementValue.Document adoc = (MyApp.MeasurementValue.Document)RecMeasurementValuePartCollection.BuildObject();
            if (MeasurementReceived != null)
            {
                MeasurementReceived(this, new MeasurementReceivedArgs(adoc));
            }
        }
    }
    
    #region 운영자 대화
    /// <summary>
    /// 운영자와 대화한다
    /// </summary>
    /// <param name="text"></param>
    public void SendAdminChat(String text)
    {
        // Needs an open session; the channel name comes from the selected remote.
        _pn.Publish()
            .Message(text)
            .Channel(_PubnubChannelName.AdminChat)
            .Async(new PNPublishResultExt((result, status) => { }));
    }

#endregion
    /// <summary>
    /// 작업이 끝난다고 메시지를 보낸다
    /// </summary>
    /// <param name="result"></param>
    public void HandleWorkerResult(BaseWorker.WorkerResult result)
    {
        //Busy를 풀고 구독을 정리한다
        IsBusy = false;
        // Cleanup comes before the event, so WorkerCompleted handlers see no active session and
        // IsBusy false.
        CleanConnection();
        if (WorkerCompleted != null)
        {
            WorkerCompleted(this, new WorkerCompletedArgs(result));
        }
    }

    /// <summary>
    /// 작업이 끝난다고 메시지를 보낸다
    /// </summary>
    /// <param name="result"></param>
    public void ReportError(string result = "")
    {
        //Busy를 풀고 구독을 정리한다
        IsBusy = false;
        // Besides local failures, this is also reached from the timer when measurement parts stop
        // arriving.
        CleanConnection();
        if (WorkerCompleted != null)
        {
            WorkerCompleted(this, new WorkerCompletedArgs(result));
        }
    }
#endregion


    /// <summary>
    /// Each tick drops stale remotes, then, only during a session, handles alive publishing and the
    /// measurement timeout.
    /// </summary>
    private void IntervallTimer_Tick(object sender, EventArgs e)
    {
        //1)주기적으로 AdminAlive채널에 탐색메시지를 전송
        //2)주기적으로 ConnectInfo컬렉션을 최신화 한다 
        if (ConnectInfos.RemoveOld())
        {
            if(ConnectionChanged != null)
                ConnectionChanged(this, new EventArgs());
        }
        if (_PubnubChannelName == null) return;
        // AliveIntervalCnt starts at 0, so the first tick of a session publishes at once; then the
        // count goes 2, 1, 0 and the next publish follows.
        if (AliveIntervalCnt <= 0)
        {
            AliveIntervalCnt = ALIVE_FACTOR;
            _pn.Publish()
                .Message(AM)
                .Channel(_PubnubChannelName.AdminAlive)
                .Async(new PNPublishResultExt((result, status ) => { })
             );
        }
        else
        {
            AliveIntervalCnt -= 1;
        }
        //
        if (MessageTimeOverCount > 0)
        {
            MessageTimeOverCount -= 1;
            return;
        }
        if (MessageTimeOverCount == 0) ReportError(Strings.PC_Measurement_TimeOver);
    }

#region Pubnub Call back for recieved messagess
    /// <summary>
    /// Handles only alive-channel messages; ConnectionChanged is raised only when Add reports that
    /// the list changed.
    /// </summary>
    private void BuildConnectInfoCollection(Pubnub pnObj, PNMessageResult<object> pnMessageResult)
    {
        String localMsg = pnMessageResult.Message.ToString();
        var newconnect = _pn.JsonPluggableLibrary.DeserializeToObject<ConnectInfo>(localMsg);
        if (newconnect == null) return;
        if (ConnectInfos.Add(newconnect))
        {
            if (ConnectionChanged != null)
                ConnectionChanged(this, new EventArgs());
        }
    }

    /// <summary>
    /// Routes session messages by channel. Ack channels only store their raw text for the polling
    /// threads, and messages on other channels are ignored.
    /// </summary>
    private void DoWorkWithReceivedMessage(Pubnub pnObj, PNMessageResult<object> pnMessageResult)
    {
        String localMsg = pnMessageResult.Message.ToString();
        if (pnMessageResult.Channel == _PubnubChannelName.WorkspaceAck)
        {
            WorkExistAck = localMsg;
            return;
        }
        else if (pnMessageResult.Channel == _PubnubChannelName.Calibration)
        {
            R_CalDocPart(_pn.JsonPluggableLibrary.DeserializeToObject<Part>(localMsg));
            return;
        }
        else if (pnMessageResult.Channel == _PubnubChannelName.Measurement)
        {
            T_MeasurementValueDoc(_pn.JsonPluggableLibrary.DeserializeToObject<Part>(localMsg));
            return;
        }
        else if (pnMessageResult.Channel == _PubnubChannelName.ItemsToWriteAck)
        {
            ItemsToWManAck = localMsg;
            return;
        }
        else if (pnMessageResult.Channel == _PubnubChannelName.RunMainCompleted)
        {
            // A result from the remote ends the session here, which also makes the session
            // thread's wait loops exit silently.
            HandleWorkerResult(_pn.JsonPluggableLibrary.DeserializeToObject<BaseWorker.WorkerResult>(localMsg));
            return;
        }
        else if (pnMessageResult.Channel == _PubnubChannelName.UserChat)
        {
            if (LogMessage != null)
                LogMessage(this, new LogEventArgs(localMsg));
            return;
        }
    }

    #endregion
/// <summary>
/// 접속을 끊는다
/// </summary>
private void CleanConnection()
{
    // Does nothing when no session is open, so calling it twice (for example, an error after a
    // remote result) has no further effect.
    if (_PubnubChannelName == null) return;
    // Disarming the timeout first keeps the timer from reporting a timeout for a session that has
    // already ended.
    MessageTimeOverCount = -1;
    _pn.RemoveListener(currentPubnubCallback);
    _pn.Unsubscribe<string>()
            .Channels(new string[]{
                _PubnubChannelName.WorkspaceAck,
                _PubnubChannelName.Calibration,
                _PubnubChannelName.Measurement,
                _PubnubChannelName.ItemsToWriteAck,
                _PubnubChannelName.RunMainCompleted,
                _PubnubChannelName.UserChat
        }).Execute();
    // Clearing the name last keeps the channel names usable by the unsubscribe call above.
    _PubnubChannelName = null;
}
}
