/*
 * Runs an update check while the form loads. The Load handler calls CheckForUpdate, which asks
 * LicenseSource.ReportItem.gg for a report and shows a status text chosen by its error code. When
 * no error is reported, it compares the client version with the reported product version. Every
 * path closes the form with DialogResult OK, except when the user confirms opening the download
 * page, which closes it with Abort.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using MyApp;

namespace M48Lib.Forms
{
	public class SplashForm : Form
	{
		LicenseSource source;

		enum StatusKey
		{
			None = 0,
			UpToDate = 1,
			Loading = 2,
			Idle = 3,
			ErrorConnect = 4,
			ErrorVersion = 5,
			ErrorUnknown = 6,
			UpdateAvailable = 7,
		}

		/// <summary>
		/// Lookup table for SetText; each of the eight StatusKey values has an entry, so the
		/// indexer always finds one.
		/// </summary>
		Dictionary<StatusKey, string> statusTexts = new Dictionary<StatusKey, string>()
		{
			{ StatusKey.None, "" },
			{ StatusKey.UpToDate, "Ihre Version ist auf dem neuesten Stand." },
			{ StatusKey.Loading, "Bitte überprüfen Sie Ihr Netzwerk-Verbindung." },
			{ StatusKey.Idle, "Ihre Version ist nicht auf dem neuesten Stand." },
			{ StatusKey.ErrorConnect, "Zeitablauf: Es konnte keinen Kontakt zum Server hergestellt werden." },
			{ StatusKey.ErrorVersion, "Ihre Version ist nicht auf dem neuesten Stand.\nMöchten Sie jetzt die neueste Version herunterladen?" },
			{ StatusKey.ErrorUnknown, "Interner Fehler in Version-Prüfbericht." },
			{ StatusKey.UpdateAvailable, "Ihre Version ist nicht auf dem neuesten Stand,\nssie müssen aktuallisieren!" },
		};

		private IContainer components;
		private Label lblTitle;
		private Label lblText;

		internal SplashForm(LicenseSource parent)
		{
			InitializeComponent();
			source = parent;
		}

		void SetText(StatusKey text)
		{
			// DoEvents lets the label repaint while the Load handler still holds the UI thread,
			// then the pause keeps each text up for Constants.ProgressTickInMs.
			lblText.Text = statusTexts[text];
			Application.DoEvents();
			Thread.Sleep(Constants.ProgressTickInMs);
		}

		/// <summary>
		/// Closes with Abort and returns false; CloseOk does the same with OK and true. Both first
		/// block the calling thread for 30000 ms.
		/// </summary>
		bool CloseAborted()
		{
			Thread.Sleep(30000);
			Cursor = System.Windows.Forms.Cursors.Arrow;
			DialogResult = System.Windows.Forms.DialogResult.Abort;
			Close();
			return false;
		}

		bool CloseOk()
		{
			Thread.Sleep(30000);
			Cursor = System.Windows.Forms.Cursors.Arrow;
			DialogResult = System.Windows.Forms.DialogResult.OK;
			Close();
			return true;
		}

		bool CheckForUpdate()
		{
			lblTitle.Text = source.fr();
			SetText(StatusKey.None);
			this.Visible = true;
			this.Cursor = System.Windows.Forms.Cursors.AppStarting;
			SetText(StatusKey.UpToDate);
			// The report is stored on the source before its err field picks the branch.
			source.fa = LicenseSource.ReportItem.gg(source);
			switch (source.fa.err)
			{
				case LicenseSource.ReportItem.RepErrors.NoConnection:
					SetText(StatusKey.Loading);
					return CloseOk();

				case LicenseSource.ReportItem.RepErrors.TimeOut:
					SetText(StatusKey.Idle);
					return CloseOk();

				case LicenseSource.ReportItem.RepErrors.NoError:
					// new Version throws if either string is not a valid version. For example,
					// client "1.2.0" with report "1.1.9" gives report <= client and the
					// ErrorVersion text, while report "1.3" is greater and leads to the prompt.
					Version clientVersionObj = new Version(source.ccd);
					Version reportVersionObj = new Version(source.fa.prod_version);

					if (reportVersionObj <= clientVersionObj)
					{
						SetText(StatusKey.ErrorVersion);
						return CloseOk();
					}
					else
					{
						SetText(StatusKey.ErrorUnknown);
						// The prompt joins five parts: the ErrorUnknown text, the server version
						// on its own line, and the UpdateAvailable text.
						string[] msgText = new string[5] { statusTexts[StatusKey.ErrorUnknown], "\nServer: ", reportVersionObj.ToString(), "\n", statusTexts[StatusKey.UpdateAvailable] };
						// Only a true answer opens the download page, built from source.fk(), and
						// aborts; any other answer closes with OK.
						if (AppContext.ConfirmAction(String.Concat(msgText)) == true)
						{
							System.Diagnostics.Process.Start("https://updates.example/" + source.fk() + "/");
							return CloseAborted();
						}
						return CloseOk();
					}

				default:
					SetText(StatusKey.ErrorConnect);
					return CloseOk();
			}
		}

		private void HandleControl_Load(object sender, EventArgs e)
		{
			CheckForUpdate();
		}

		#region Windows Forms Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		void InitializeComponent()
		{
			this.lblTitle = new System.Windows.Forms.Label();
			this.lblText = new System.Windows.Forms.Label();
			this.SuspendLayout();
			this.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblTitle.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblTitle.Location = new System.Drawing.Point(0, 0);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(307, 36);
			this.lblTitle.TabIndex = 0;
			this.lblTitle.Text = "Prüfe nach Update...";
			this.lblTitle.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.lblText.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.lblText.Font = new System.Drawing.Font("Arial", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblText.Location = new System.Drawing.Point(0, 36);
			this.lblText.Name = "lblText";
			this.lblText.Size = new System.Drawing.Size(307, 79);
			this.lblText.TabIndex = 1;
			this.lblText.Text = "Bitte warten...";
			this.lblText.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.AutoScaleDimensions = new System.Drawing.SizeF(12F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(307, 229);
			this.ControlBox = false;
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.lblText);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SplashForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Load += new System.EventHandler(this.HandleControl_Load);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
