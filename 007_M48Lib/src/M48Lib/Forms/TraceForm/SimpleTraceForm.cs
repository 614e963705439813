using CommonLib;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using max_Comm;

namespace M48Lib.Forms.TraceForm
{
    public partial class SimpleTraceForm : Form, IEPR_Tracer
    {
        /// <summary>
        /// One traced message: a millisecond timestamp string, a direction or source label, and a
        /// private copy of the payload bytes.
        /// </summary>
        private class TraceMessage
        {
            private string _sMsgTime;
            private string _sMsgGood;
            private byte[] _bMsgByte;

            public string Timestamp
            {
                get { return _sMsgTime; }
                set { _sMsgTime = value; }
            }
            public string Source
            {
                get { return _sMsgGood; }
                set { _sMsgGood = value; }
            }
            public byte[] Payload
            {
                get { return _bMsgByte; }
                set { _bMsgByte = value; }
            }

            public TraceMessage(string msgGood, byte[] msgArray, int pos)
            {
                // DateTime.Now is local time, so this count is local milliseconds since 1970, not
                // a UTC Unix time.
                TimeSpan ts = DateTime.Now.Subtract(new DateTime(1970, 1, 1, 0, 0, 0));
                Timestamp = ((Int64)ts.TotalMilliseconds).ToString();
                this.Source = msgGood;
                // Copies only the first pos bytes, so later reuse of the caller's buffer does not
                // change the trace; pos larger than msgArray.Length makes Array.Copy throw.
                Payload = new byte[pos];
                Array.Copy(msgArray, Payload, pos);
            }

            public TraceMessage(string msgGood)
            {
                TimeSpan ts = DateTime.Now.Subtract(new DateTime(1970, 1, 1, 0, 0, 0));
                Timestamp = ((Int64)ts.TotalMilliseconds).ToString();
                this.Source = msgGood;
                // A text-only message gets an empty payload, so its hex column is blank instead of
                // null.
                Payload = new byte[0];
            }

            private static string HexDump(byte[] buf)
            {
                string dump = "";
                for (int i = 0; i < buf.Length; i++)
                {
                    // Each byte becomes two uppercase hex digits plus a space, e.g. {0x0A, 0xFF}
                    // gives "0A FF ".
                    dump += buf[i].ToString("X2") + " ";
                }
                return dump;
            }

            private static string HexDump(byte[] buf, int pos)
            {
                string dump = "";
                for (int i = 0; i < pos; i++)
                {
                    dump += buf[i].ToString("X2") + " ";
                }
                return dump;
            }

            public string GetPayloadHex()
            {
                return HexDump(Payload);
            }

            public string FormatLine()
            {
                return Timestamp + " " + Source + " " + GetPayloadHex();
            }

            public ListViewItem ToListViewItem()
            {
                return new ListViewItem(Timestamp) { SubItems = { Source, GetPayloadHex() } };
            }
        }

        private class TraceMessageQueue : Queue<TraceMessage> { }

        private System.Timers.Timer StaleAsyncRefresh;
        private const int StaleTime = 500;
        private int StaleCount;
        /// <summary>
        /// Caps both the pending queue and the rows kept in the list view.
        /// </summary>
        private const int maxLines = 5;
        private bool ForceClose;

        private TraceMessageQueue DataList = new TraceMessageQueue();

        public SimpleTraceForm()
        {
            InitializeComponent();

            this.StaleAsyncRefresh = new System.Timers.Timer(StaleTime);
            this.StaleAsyncRefresh.Stop();
            this.StaleAsyncRefresh.Elapsed += new System.Timers.ElapsedEventHandler(StaleAsyncRefresh_TimedEvent);
        }

        public void Close()
        {
            this.ForceClose = true;
            base.Close();
        }

        private void Form_FormClosing(Object e, FormClosingEventArgs v)
        {
            this.StaleAsyncRefresh.Stop();
            // Closing by the user only hides the window so it can be shown again; only Close() on
            // this class really closes it.
            if (!this.ForceClose)
            {
                v.Cancel = true;
                this.Hide();
            }
        }

        public void AddMessage(byte[] msgByte)
        {
            EnqueueAdder(new TraceMessage("X", msgByte, msgByte.Length));
        }

        public void AddMessage(byte[] msgByte, int len)
        {
            EnqueueAdder(new TraceMessage("X", msgByte, len));
        }

        public void AddMessage(string msgGood, byte[] msgByte)
        {
            EnqueueAdder(new TraceMessage(msgGood, msgByte, msgByte.Length));
        }

        public void AddMessage(string msgGood, byte[] msgByte, int len)
        {
            EnqueueAdder(new TraceMessage(msgGood, msgByte, len));
        }

        public void AddMessage(string msgGood)
        {
            EnqueueAdder(new TraceMessage(msgGood));
        }

        //This adds to the queue of pending items to display.
        private void EnqueueAdder(TraceMessage di)
        {
            // The refresh drains DataList on the UI thread under this same lock, so producers and
            // the refresh never touch the queue at once.
            lock (DataList)
            {
                // Drops the oldest entries before adding, so the queue holds at most maxLines + 1
                // messages and a burst keeps only the newest.
                while (DataList.Count > maxLines)
                    DataList.Dequeue();
                DataList.Enqueue(di);
            }
            // Gives the timer five more ticks after the last message before it stops itself.
            this.StaleCount = 5;

            // While hidden the timer is not started, so messages just pile up in the capped queue
            // until the next message arrives while visible.
            if (this.Visible)
            {
                if (!this.StaleAsyncRefresh.Enabled)
                    this.StaleAsyncRefresh.Start();
            }
        }

        private void SimpleTraceForm_Refresh()
        {
            // The timer fires on a pool thread, so the list view is only changed after marshalling
            // onto the UI thread.
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new System.Action(SimpleTraceForm_Refresh));
                }
                catch { }
                return;
            }
            this.SuspendLayout();

            lock (DataList)
                while (DataList.Count > 0)
                {
                    TraceMessage Line = DataList.Dequeue();
                    // Newest rows go on top, so the bottom row is removed first to keep at most
                    // maxLines rows.
                    if (listView1.Items.Count >= maxLines)
                        listView1.Items.RemoveAt(listView1.Items.Count - 1);
                    listView1.Items.Insert(0, Line.ToListViewItem());
                }
            this.ResumeLayout();
        }

        private void StaleAsyncRefresh_TimedEvent(object source, System.Timers.ElapsedEventArgs e)
        {
            //Refresh the window in the UI thread, which takes the queue lock there: holding it
            //here while Invoke waits for the UI thread would block an AddMessage made on it.
            SimpleTraceForm_Refresh();

            // Counts down the ticks granted by EnqueueAdder; the timer stops only after a tick
            // with the count already at zero.
            if (this.StaleCount > 0)
            {
                this.StaleCount -= 1;
            }
            else
            {
                this.StaleAsyncRefresh.Stop();
            }

        }

        private void Form_Load(object sender, EventArgs e)
        {
            on_resizing(this.listView1);
        }

        private void listView1_Resize(object sender, EventArgs e)
        {
            on_resizing((ListViewNF)sender);
        }

        private void on_resizing(ListViewNF lv)
        {
        }

        private void SimpleTraceForm_ResizeEnd(object sender, EventArgs e)
        {
            // Only the last column is reset, to 200 pixels, after a user resize.
            listView1.Columns[listView1.Columns.Count - 1].Width = 200;
        }

        private void SimpleTraceForm_SizeChanged(object sender, EventArgs e)
        {
        }
    }
}
