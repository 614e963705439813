/*
 * Runs one remote session over a PubnubMessenger on the user side. The constructor wires up the
 * chat form and creates the messenger, and Start connects it. Messenger events then move the
 * session forward: a received workspace is loaded on the chat form's thread, which builds the
 * ASAP2 state, a form collection and a CcpLcanDirectWorker, and runs the worker. The worker's
 * progress end sends a calibration document, each periodic tick sends measurement values while
 * connected, and run completion disconnects the messenger and raises SessionCompleted. The forms
 * and worker fields stay null until a workspace arrives, so the handlers that touch them use
 * null-conditional calls.
 */
using System;
using System.Windows.Forms;
using M48Lib.Communication.Workers;
using M48Lib.Forms.Connects;
using MyApp;
using MyApp.Calibration2;
using MyApp.MeasurementValue;
using M48Lib.Forms;
using M48Lib.Main;
using MyApp.BaseForm;
using System.Threading;

namespace M48Lib.Forms
{
	public class PubnubUserManager
	{
		private PubnubMessenger messenger;

		private BaseFormCollection forms;

		private BaseWorker worker;

		private ProgressForm progressForm;

		/// <summary>
		/// Status sink supplied by the caller; every status line goes through it, and FinishSession
		/// clears it with ReportType.None and null.
		/// </summary>
		private Action<ReportType, object> setStatus;

		private M48Lib.Main.ChatForm chatForm;

		public Control ParentControl { get; set; }

        public EventHandler<EventArgs> SessionStared;

		public EventHandler<EventArgs> SessionCompleted;

		public PubnubUserManager(Action<ReportType, object> set_status, M48Lib.Main.ChatForm chat_form)
		{
			setStatus = set_status;
			chatForm = chat_form;
			chatForm.SetTitle("Chat");
			chatForm.MessageEntered += OnChatMessageEntered;
			// Start only calls Connect on the messenger created here, so construction must come
			// first; all handlers are attached before that call.
			CreateMessenger();
			if (SessionCompleted != null)
			{
				SessionCompleted(this, new EventArgs());
			}
		}

		public void Start()
		{
			messenger.Connect();
		}

		public bool IsStarted()
		{
			return (messenger.IsSubscribed == true);
		}

		public bool IsAdminConnected()
		{
			return (messenger.IsAdminOnline == true);
		}

		public void PublishConnectInfo(string workspace_name, int base_code)
		{
			messenger.PublishConnectInfo(workspace_name, base_code);
		}

		void CreateMessenger()
		{
			messenger = new PubnubMessenger(AppContext.Environment2.fo(), AppContext.Environment2.gf());
			messenger.WorkspaceStarted += OnMessengerStarted;
			messenger.WorkspaceReceived += OnWorkspaceReceived;
			messenger.CalibrationCompleted += OnCalibrationCompleted;
			messenger.AdminTimedOut += OnAdminTimedOut;
			messenger.ItemsToWriteStarted += OnItemsToWriteStarted;
			messenger.ItemsToWriteReceived += OnItemsToWriteReceived;
			messenger.ChatReceived += OnChatReceived;
		}

		void LoadWorkspace(MyApp.Workspace local)
		{
			// Messenger events can arrive on another thread; calling back through Invoke runs the
			// whole load on the chat form's thread, where the progress dialog and worker events
			// are set up.
			if (this.chatForm.InvokeRequired)
			{
				chatForm.Invoke(new Action(() => LoadWorkspace(local)));
				return;
			}
			// An empty WorkerType ends the session at once with an ObjectNotFoundError result, so
			// the messenger is still disconnected and SessionCompleted still fires.
			if (local.WorkerType == "")
			{
				FinishSession(new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.ObjectNotFoundError, "No Worker!"));
				return;
			}
			// The workspace's ASAP2 text becomes the global state first, because the section
			// form's FindNode resolves the saved config nodes against it before the form
			// collection restores them.
			AppContext.GlobalState = new ASAP2Lib.ASAP2(local.ASAP2Text, local.MainModuleName, local.LeastSignificantByteFirst, null, "");
			ASAP2Lib.ASAP2_SectionsForm sec = new ASAP2Lib.ASAP2_SectionsForm(AppContext.GlobalState, true);
			local.Configs.RefreshNodes(sec.FindNode);
			this.forms = new BaseFormCollection(5, AppContext.Environment2.fd.TempPath, null);
			this.forms.ReleaseVersion = true;
			forms.SetCurrentAsap2(AppContext.GlobalState);
			forms.RestoreConfigs(local.Configs, null, 1);
			worker = new CcpLcanDirectWorker(local, forms);
			worker.SetPeriodicTickInterval(1000);
			worker.EcuVersionRead += (sender, e) => { var version = e.EcuVersion; };
			worker.ProgressOpBegin += (sender, e) =>
			{
				setStatus(ReportType.AdminLog, "Lade Daten...");
				// A dialog closed by CloseProgressForm is disposed and gets replaced here.
				// ShowDialog is modal and returns only once the dialog is closed.
				if (progressForm == null || progressForm.IsDisposed)
				{
					progressForm = new ProgressForm();
					progressForm.SetTitle("Fortschritt");
					progressForm.ShowDialog(ParentControl);
				}
			};
			// Steps update the dialog created in ProgressOpBegin.
			worker.ProgressOpStep += (sender, e) => progressForm.SetPerc(e.ProgressPerc);
			worker.ProgressOpEnd += (sender, e) =>
			{
				CloseProgressForm();
				setStatus(ReportType.AdminLog, "Sende Kalibrierung...");
				// After loading ends, the calibration items collected from the forms are sent as
				// one Calibration2 document.
				messenger.StartCalibration(new MyApp.Calibration2.Document(forms.CollectCalibration2Items("")));
			};
			worker.PeriodicTick += (sender, e) =>
			{
				setStatus(ReportType.AdminLog, "Lese Messwerte...");
				// The messenger's current page is copied into the forms before collecting, so the
				// measurement items follow that page; nothing is sent while the messenger is
				// disconnected.
				forms.SelectedPageKey = messenger.CurrentPageKey;
				if (messenger.IsConnected)
				{
					messenger.StartMeasurement(new MyApp.MeasurementValue.Document(forms.CollectMeasurementValueItems()));
				}
			};
			// The worker's result is passed through FinishSession to Disconnect.
			worker.RunCompleted += (sender, e) => FinishSession((BaseWorker.WorkerResult)e.Result);
			worker.RunMain();
		}

		void CloseProgressForm()
		{
			if (this.progressForm == null)
			{
				return;
			}
			// Each step has its own try, so a failure in Hide or Close still lets the later steps
			// run. The field is kept, and its IsDisposed state lets ProgressOpBegin create a fresh
			// dialog.
			try
			{
				progressForm.Hide();
			}
			catch (Exception)
			{
			}
			try
			{
				progressForm.Close();
			}
			catch (Exception)
			{
			}
			try
			{
				progressForm.Dispose();
			}
			catch (Exception)
			{
			}
		}

		void FinishSession(BaseWorker.WorkerResult workRes)
		{
			this.setStatus(ReportType.AdminLog, "Sichere Daten...");
			this.messenger.Disconnect(workRes);
			// Disconnect gets the worker result first; after a pause of Constants.ProgressTickInMs
			// the status is cleared and listeners are told.
			Thread.Sleep(Constants.ProgressTickInMs);
			setStatus(ReportType.None, null);
			if (SessionCompleted != null)
			{
				SessionCompleted(this, new EventArgs());
			}
		}

		/// <summary>
		/// on send from chatForm
		/// </summary>
		private void OnChatMessageEntered(object sender, M48Lib.Main.ChatForm.MessageEnteredEventArgs e)
		{
			// Text entered before the subscription is active is dropped without being echoed or
			// sent.
			if (messenger.IsSubscribed == true)
			{
				this.chatForm.AddMessage("YOU <--" + e.Text + System.Environment.NewLine);
				this.messenger.SendChatMessage(e.Text);
			}
		}

		/// <summary>
		/// On start PubnubUserManager
		/// </summary>
		private void OnMessengerStarted(object sender, EventArgs e)
		{
			if (SessionStared != null)
			{
				SessionStared(this, new EventArgs());
			}
			this.setStatus(ReportType.AdminLog, "Chat_Verbinde...");
		}

		/// <summary>
		/// On workspace received from admin
		/// </summary>
		private void OnWorkspaceReceived(object sender, PubnubMessenger.WorkspaceEventArgs e)
		{
			this.setStatus(ReportType.AdminLog, "Hole Daten...");
			LoadWorkspace(e.Workspace);
		}

		/// <summary>
		/// On admin connected to PubnubUserManager
		/// </summary>
		private void OnCalibrationCompleted(object sender, EventArgs e)
		{
			this.setStatus(ReportType.AdminLog, "Hole Kalibrierung...");
			this.chatForm.AddMessage("Connected to admin" + System.Environment.NewLine);
			this.chatForm.EnableSend();
		}

		/// <summary>
		/// On admin disconnected from PubnubUserManager
		/// </summary>
		private void OnAdminTimedOut(object sender, EventArgs e)
		{
			// The worker is null until a workspace has been loaded, so a timeout before that only
			// updates the chat form.
			this.worker?.Cancel();
			this.chatForm.AddMessage("Admin disconnected:" + System.Environment.NewLine);
			this.chatForm.DisableSend();
		}

		/// <summary>
		/// On waiting for admin
		/// </summary>
		private void OnItemsToWriteStarted(object sender, EventArgs e)
		{
			this.setStatus(ReportType.AdminLog, "Warte auf Admin...");
		}

		/// <summary>
		/// On items to write ready to be written
		/// </summary>
		private void OnItemsToWriteReceived(object sender, PubnubMessenger.ItemsToWriteEventArgs e)
		{
			var it = e.ItemsToWrite;
			// Each list is handed to the form collection; if no workspace has been loaded yet,
			// forms is null and the items are ignored.
			this.forms?.SetAdjustablesToBePulledForWrite(it.AdjustablesToWrite);
			this.forms?.SetMapVectorsToBePulledForWrite(it.MapVectorsToWrite);
			this.forms?.SetMeasurementsToBePulledForWrite(it.MeasurementsToWrite);
		}

		/// <summary>
		/// Show chatForm with text message
		/// </summary>
		private void OnChatReceived(object sender, PubnubMessenger.ChatMessageEventArgs e)
		{
			// Like LoadWorkspace, the chat form is shown on its own thread, not on the messenger's.
			if (this.chatForm.InvokeRequired)
			{
				chatForm.Invoke(new Action(() => OnChatReceived(sender, e)));
				return;
			}
			// Every received message brings up the chat form before its text is appended.
			this.chatForm.Show();
			this.chatForm.AddMessage("Admin --> (" + e.Text + System.Environment.NewLine);
		}
	}
}
