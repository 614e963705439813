using System;
using System.Windows.Forms;

namespace M48Lib.Main
{
    /// <summary>Chat window of a remote calibration session: the log of messages and a line to send.</summary>
    public class ChatForm : Form
    {
        public class MessageEnteredEventArgs : EventArgs
        {
            public MessageEnteredEventArgs(string text) { Text = text; }
            public string Text { get; private set; }
        }

        public event EventHandler<MessageEnteredEventArgs> MessageEntered;

        private readonly TextBox log = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
        private readonly TextBox input = new TextBox { Dock = DockStyle.Fill };
        private readonly Button send = new Button { Text = "Send", Dock = DockStyle.Right, Enabled = false };
        private bool closing;

        public ChatForm()
        {
            Panel bottom = new Panel { Dock = DockStyle.Bottom, Height = input.PreferredHeight + 4 };
            bottom.Controls.Add(input);
            bottom.Controls.Add(send);
            Controls.Add(log);
            Controls.Add(bottom);
            AcceptButton = send;
            send.Click += OnSendClick;
        }

        public void SetTitle(string title) { Text = title; }

        public void AddMessage(string text)
        {
            if (InvokeRequired) { Invoke(new Action(() => AddMessage(text))); return; }
            log.AppendText(text);
        }

        public void EnableSend() { send.Enabled = true; }

        public void DisableSend() { send.Enabled = false; }

        /// <summary>Closes for good; a plain close by the user only hides the window.</summary>
        public void CloseExt()
        {
            closing = true;
            Close();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (!closing && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            base.OnFormClosing(e);
        }

        private void OnSendClick(object sender, EventArgs e)
        {
            if (input.Text.Length == 0) return;
            if (MessageEntered != null) MessageEntered(this, new MessageEnteredEventArgs(input.Text));
            input.Clear();
        }
    }
}
