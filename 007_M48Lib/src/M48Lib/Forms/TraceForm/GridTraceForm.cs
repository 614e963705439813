using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using max_Comm;
using BrightIdeasSoftware;
using CommonLib;

namespace M48Lib.Forms.TraceForm
{
    public partial class GridTraceForm : Form, IEPR_Tracer
    {
        private GridTraceView olv;
        /// <summary>
        /// Same message shape as the simple trace window, without the list view helpers.
        /// </summary>
        private class GridTraceMessage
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

            public GridTraceMessage(string msgGood, byte[] msgArray, int pos)
            {
                // Local time since 1970 in milliseconds, not a UTC Unix time.
                TimeSpan ts = DateTime.Now.Subtract(new DateTime(1970, 1, 1, 0, 0, 0));
                Timestamp = ((Int64)ts.TotalMilliseconds).ToString();
                this.Source = msgGood;
                // Keeps a private copy of the first pos bytes; pos beyond the source length
                // throws.
                Payload = new byte[pos];
                Array.Copy(msgArray, Payload, pos);
            }

            public GridTraceMessage(string msgGood)
            {
                TimeSpan ts = DateTime.Now.Subtract(new DateTime(1970, 1, 1, 0, 0, 0));
                Timestamp = ((Int64)ts.TotalMilliseconds).ToString();
                this.Source = msgGood;
                Payload = new byte[0];
            }

            private static string HexDump(byte[] buf)
            {
                string dump = "";
                for (int i = 0; i < buf.Length; i++)
                {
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
        }

        private class GridMessageQueue : Queue<GridTraceMessage> { }
        private GridMessageQueue DataList = new GridMessageQueue();

        private System.Timers.Timer StaleAsyncRefresh;
        /// <summary>
        /// Polls faster than the simple window; five stale ticks stop it after about one second of
        /// silence.
        /// </summary>
        private const int StaleTime = 200;
        private int StaleCount;

        private const int maxLines = 5;

        private bool ForceClose;

        public GridTraceForm()
        {
            InitializeComponent();

            // The grid is bound to the same queue object that EnqueueAdder fills, so rebuilding
            // the list shows the queued messages directly.
            olv = new GridTraceView(DataList);
            this.Controls.Add(this.olv);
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
            // A user close only hides the window; Close() on this class sets the flag that allows
            // a real close.
            if (!this.ForceClose)
            {
                v.Cancel = true;
                this.Hide();
            }
        }

        public void AddMessage(byte[] msgByte)
        {
            EnqueueAdder(new GridTraceMessage("X", msgByte, msgByte.Length));
        }

        public void AddMessage(byte[] msgByte, int len)
        {
            EnqueueAdder(new GridTraceMessage("X", msgByte, len));
        }

        public void AddMessage(string msgGood, byte[] msgByte)
        {
            EnqueueAdder(new GridTraceMessage(msgGood, msgByte, msgByte.Length));
        }

        public void AddMessage(string msgGood, byte[] msgByte, int len)
        {
            EnqueueAdder(new GridTraceMessage(msgGood, msgByte, len));
        }

        public void AddMessage(string msgGood)
        {
            EnqueueAdder(new GridTraceMessage(msgGood));
        }

        //This adds to the queue of pending items to display.
        private void EnqueueAdder(GridTraceMessage di)
        {
            lock (DataList)
            {
                // At most maxLines + 1 messages stay in the queue; older ones are discarded before
                // the new one is added.
                while (DataList.Count > maxLines)
                    DataList.Dequeue();
                DataList.Enqueue(di);
            }
            this.StaleCount = 5;

            // Refreshes are started only while the window is visible.
            if (this.Visible)
            {
                if (!this.StaleAsyncRefresh.Enabled)
                    this.StaleAsyncRefresh.Start();
            }
        }

        private void GridTraceForm_Refresh()
        {
            // Unlike the simple window, Invoke is not guarded here, so an exception from it
            // reaches the timer thread.
            if (this.InvokeRequired)
            {
                this.Invoke(new System.Action(GridTraceForm_Refresh));
                return;
            }
            // BuildList(false) re-reads the bound queue without keeping the current scroll
            // position.
            lock (DataList)
                this.olv.BuildList(false);
        }

        private void StaleAsyncRefresh_TimedEvent(object source, System.Timers.ElapsedEventArgs e)
        {
            //Refresh the window in the UI thread, which takes the queue lock there: holding it
            //here while Invoke waits for the UI thread would block an AddMessage made on it.
            GridTraceForm_Refresh();

            if (this.StaleCount > 0)
            {
                this.StaleCount -= 1;
            }
            else
            {
                this.StaleAsyncRefresh.Stop();
            }

        }

        /// <summary>
        /// Three-column grid view over the queued messages: time, direction and hex data.
        /// </summary>
        private class GridTraceView : BrightIdeasSoftware.ObjectListView
        {
            public GridTraceView(GridMessageQueue items)
                : base()
            {
                this.Name = "DataList";
                this.Visible = true;
                this.AutoSize = false;
                this.Dock = DockStyle.Fill;
                this.Padding = new Padding(11);
                this.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, FontStyle.Regular, GraphicsUnit.Pixel);
                this.FullRowSelect = true;
                IsSimpleDragSource = false;
                UseCellFormatEvents = false;
                ShowGroups = false;
                BuildColumns();
                SetObjects(items);
                return;
            }

            private void BuildColumns()
            {
                {
                    OLVColumn col = new OLVColumn("Time", "Time");
                    // Each getter casts the row object, so only GridTraceMessage instances may be
                    // in the bound collection.
                    col.AspectGetter = delegate (object incoming) { return ((GridTraceMessage)incoming).Timestamp; };
                    col.TextAlign = HorizontalAlignment.Right;
                    col.Width = 33;
                    this.Columns.Add(col);
                }
                {
                    OLVColumn col = new OLVColumn("Dir", "Dir");
                    col.AspectGetter = delegate (object incoming) { return ((GridTraceMessage)incoming).Source; };
                    col.TextAlign = HorizontalAlignment.Left;
                    col.Width = 33;
                    this.Columns.Add(col);
                }
                {
                    OLVColumn col = new OLVColumn("Data", "Data");
                    col.AspectGetter = delegate (object incoming) { return ((GridTraceMessage)incoming).GetPayloadHex(); };
                    col.TextAlign = HorizontalAlignment.Left;
                    col.Width = 173;
                    this.Columns.Add(col);
                }
            }
        }
    }
}
