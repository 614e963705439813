/// <summary>
/// Shows information and status taken from a LicenseSource, with update and site links and two
/// buttons that defer to the source. The Load event runs Button1Click, which fills the text box,
/// extends the caption and sets up both links from the report in _source.fa. The two buttons close
/// the form only when their source call returns true.
/// </summary>
internal class UpdateCheckForm : System.Windows.Forms.Form
{
    private LicenseSource _source;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.TextBox txtInfoFile;
    private System.Windows.Forms.Button btnCopyClipboard;
    private System.Windows.Forms.LinkLabel lblSiteLink;
    private System.Windows.Forms.LinkLabel llblUpdate;
    private System.Windows.Forms.Button Button2;
    private System.Windows.Forms.Button Button3;

    public UpdateCheckForm(LicenseSource source)
    {
        InitializeComponent();
        _source = source;
    }

    private void Button1Click(object Sender, System.EventArgs E)
    {
        txtInfoFile.Text = _source.gf();
        Text = Text + StringLookup.bxn(27698) + _source.fe.cdm.ToString() + StringLookup.bxn(18922);

        LicenseSource.ReportItem report = _source.fa;
        // With no report or a nonzero err, both links are hidden and the version comparison is
        // skipped.
        if (report == null || report.err != 0)
        {
            llblUpdate.Text = StringLookup.bxn(27703);
            llblUpdate.Visible = false;
            lblSiteLink.Text = StringLookup.bxn(28633);
            lblSiteLink.Visible = false;
            return;
        }

        // System.Version compares each part as a number, so 1.2.10 is newer than 1.2.9; a
        // malformed string throws.
        System.Version current = new System.Version(_source.ccd);
        if (new System.Version(report.prod_version) > current)
        {
            llblUpdate.Text = StringLookup.bxn(28624);
            // The link covers the whole text, so a click anywhere passes fk()'s value to
            // llblUpdateLinkClicked.
            llblUpdate.Links.Add(new System.Windows.Forms.LinkLabel.Link { LinkData = _source.fk(), Length = llblUpdate.Text.Length });
            llblUpdate.Enabled = true;
        }
        else
        {
            llblUpdate.Text = StringLookup.bxn(28646);
            llblUpdate.Enabled = false;
        }

        // Only when reg is false is the site link made clickable.
        if (!report.reg)
        {
            lblSiteLink.Text = StringLookup.bxn(28559);
            lblSiteLink.Links.Add(new System.Windows.Forms.LinkLabel.Link { LinkData = _source.fl(), Length = lblSiteLink.Text.Length });
            lblSiteLink.Enabled = true;
        }
        else
        {
            lblSiteLink.Text = StringLookup.bxn(28564);
            lblSiteLink.Enabled = false;
        }
    }

    private void btnCopyClipboardClick(object Sender, System.EventArgs E)
    {
        System.Windows.Forms.Clipboard.SetText(txtInfoFile.Text);
    }

    private void Button2Click(object sender, System.EventArgs e)
    {
        if (_source.fi())
            Close();
    }

    private void Button3Click(object sender, System.EventArgs e)
    {
        if (_source.fj())
            Close();
    }


    private void lblSiteLinkLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
        // Process.Start hands the link's string to the shell; unlike the update link, this one
        // also closes the form.
        System.Diagnostics.Process.Start((string)e.Link.LinkData);
        Close();
    }

    private void llblUpdateLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
       System.Diagnostics.Process.Start((string)e.Link.LinkData);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
            components.Dispose();
        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UpdateCheckForm));
        txtInfoFile = new System.Windows.Forms.TextBox();
        btnCopyClipboard = new System.Windows.Forms.Button();
        lblSiteLink = new System.Windows.Forms.LinkLabel();
        llblUpdate = new System.Windows.Forms.LinkLabel();
        Button2 = new System.Windows.Forms.Button();
        Button3 = new System.Windows.Forms.Button();
        SuspendLayout();

        txtInfoFile.Font = new System.Drawing.Font(StringLookup.bxn(17337), NumberLookup.bxt(4), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
        txtInfoFile.Location = new System.Drawing.Point(NumberLookup.bxr(42), NumberLookup.bxr(42));
        txtInfoFile.Multiline = true;
        txtInfoFile.Name = StringLookup.bxn(28600);
        txtInfoFile.ReadOnly = true;
        txtInfoFile.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
        txtInfoFile.Size = new System.Drawing.Size(NumberLookup.bxr(173), NumberLookup.bxr(101));
        txtInfoFile.TabIndex = 2;
        txtInfoFile.Text = StringLookup.bxn(28595);

        btnCopyClipboard.Location = new System.Drawing.Point(NumberLookup.bxr(128), NumberLookup.bxr(174));
        btnCopyClipboard.Name = StringLookup.bxn(28530);
        btnCopyClipboard.Size = new System.Drawing.Size(NumberLookup.bxr(175), NumberLookup.bxr(176));
        btnCopyClipboard.TabIndex = 3;
        btnCopyClipboard.Text = StringLookup.bxn(28426);
        btnCopyClipboard.UseVisualStyleBackColor = true;
        btnCopyClipboard.Click += new System.EventHandler(btnCopyClipboardClick);

        lblSiteLink.AutoSize = true;
        lblSiteLink.Location = new System.Drawing.Point(NumberLookup.bxr(10), NumberLookup.bxr(177));
        lblSiteLink.Name = StringLookup.bxn(28444);
        lblSiteLink.Size = new System.Drawing.Size(NumberLookup.bxr(178), NumberLookup.bxr(82));
        lblSiteLink.TabIndex = NumberLookup.bxr(6);
        lblSiteLink.TabStop = true;
        lblSiteLink.Text = StringLookup.bxn(28462);
        lblSiteLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(lblSiteLinkLinkClicked);

        llblUpdate.AutoSize = true;
        llblUpdate.Location = new System.Drawing.Point(NumberLookup.bxr(10), NumberLookup.bxr(179));
        llblUpdate.Name = StringLookup.bxn(28473);
        llblUpdate.Size = new System.Drawing.Size(NumberLookup.bxr(123), NumberLookup.bxr(82));
        llblUpdate.TabIndex = NumberLookup.bxr(1);
        llblUpdate.TabStop = true;
        llblUpdate.Text = StringLookup.bxn(28363);
        llblUpdate.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(llblUpdateLinkClicked);

        Button2.Location = new System.Drawing.Point(NumberLookup.bxr(180), NumberLookup.bxr(181));
        Button2.Name = StringLookup.bxn(28354);
        Button2.Size = new System.Drawing.Size(NumberLookup.bxr(182), NumberLookup.bxr(176));
        Button2.TabIndex = NumberLookup.bxr(7);
        Button2.Text = StringLookup.bxn(28378);
        Button2.UseVisualStyleBackColor = true;
        Button2.Click += new System.EventHandler(Button2Click);

        Button3.Location = new System.Drawing.Point(NumberLookup.bxr(183), NumberLookup.bxr(181));
        Button3.Name = StringLookup.bxn(28370);
        Button3.Size = new System.Drawing.Size(NumberLookup.bxr(182), NumberLookup.bxr(176));
        Button3.TabIndex = NumberLookup.bxr(8);
        Button3.Text = StringLookup.bxn(28394);
        Button3.UseVisualStyleBackColor = true;
        Button3.Click += new System.EventHandler(Button3Click);

        AutoScaleDimensions = new System.Drawing.SizeF(NumberLookup.bxt(12), NumberLookup.bxt(13));
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        ClientSize = new System.Drawing.Size(NumberLookup.bxr(184), NumberLookup.bxr(137));
        Controls.Add(Button3);
        Controls.Add(Button2);
        Controls.Add(llblUpdate);
        Controls.Add(lblSiteLink);
        Controls.Add(btnCopyClipboard);
        Controls.Add(txtInfoFile);
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
        Icon = (System.Drawing.Icon)resources.GetObject(StringLookup.bxn(27734));
        MaximizeBox = false;
        MinimizeBox = false;
        Name = StringLookup.bxn(28388);
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        Text = StringLookup.bxn(28403);
        Load += new System.EventHandler(Button1Click);
        ResumeLayout(false);
        PerformLayout();
    }
}
