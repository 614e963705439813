using System;
using System.Windows.Forms;

namespace M48Lib.Forms.Connects
{
    /// <summary>
    /// Start window of the connect products: it opens the product's workspace (the text the
    /// launcher put in IniFile) in a main window, and offers the station to a remote
    /// calibration session while it is open.
    /// </summary>
    public class ConnectForm : Form
    {
        private readonly Label statusLabel = new Label { Dock = DockStyle.Bottom, Height = 24 };
        private readonly Timer aliveTimer = new Timer { Interval = 500 };
        private PubnubUserManager pubnub;

        public ConnectForm()
        {
            Text = AppContext.Environment2.GetAppTitle();
            ClientSize = new System.Drawing.Size(320, 120);
            StartPosition = FormStartPosition.CenterScreen;
            Button open = new Button { Text = "Connect", Dock = DockStyle.Fill };
            open.Click += OnOpenClick;
            Controls.Add(open);
            Controls.Add(statusLabel);
            aliveTimer.Tick += OnAliveTick;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The chat form's handle is made here, on the UI thread, where the station builds its forms and worker.
            M48Lib.Main.ChatForm chat = new M48Lib.Main.ChatForm();
            IntPtr handle = chat.Handle;
            pubnub = new PubnubUserManager(SetStatus, chat) { ParentControl = this };
            // No announcement (a driver read) while a session uses the driver; after it, the station is offered again.
            pubnub.SessionStared += (s, a) => BeginInvoke(new Action(aliveTimer.Stop));
            pubnub.SessionCompleted += (s, a) => BeginInvoke(new Action(() => { pubnub.Start(); aliveTimer.Start(); }));
            pubnub.Start();
            aliveTimer.Start();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            aliveTimer.Stop();
            base.OnFormClosed(e);
        }

        private void OnAliveTick(object sender, EventArgs e)
        {
            pubnub.PublishConnectInfo(Drivers.LcanDriver.GetStationID(), 0);
        }

        private void SetStatus(ReportType type, object status)
        {
            if (InvokeRequired) { BeginInvoke(new Action(() => SetStatus(type, status))); return; }
            statusLabel.Text = status == null ? "" : status.ToString();
        }

        private void OnOpenClick(object sender, EventArgs e)
        {
            using (Main main = new Main(AppContext.Environment2.IniFile, false))
                main.ShowDialog(this);
        }
    }

    public class ConnectDDF : ConnectForm { }

    public class ConnectFord : ConnectForm { }

    public class ConnectOmegas : ConnectForm { }
}
