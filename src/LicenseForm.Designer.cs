using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using JalteVex.EasyIntegration;

/// <summary>
/// The registration dialog. Serial activation, trial activation and registering a license file
/// all go through the TLLInterface handed in by Licensing.
/// </summary>
[DesignerGenerated]
internal sealed class LicenseForm : Form
{
    private IContainer components;

    private PictureBox logoBox;

    private TextBox serialBox;

    private Button activateButton;

    private Button trialButton;

    private LinkLabel buyLink;

    private CheckBox expandBox;

    private GroupBox advancedGroupBox;

    private TextBox hardwareIdBox;

    private TextBox licenseBox;

    private Button browseButton;

    private Button registerButton;

    private Label statusLabel;

    private Button closeButton;

    private string websiteUrl = String.Empty;

    private TLLInterface licensing = null;

    public LicenseForm()
    {
        this.Load += new EventHandler(LicenseForm_Load);
        InitializeComponent();
    }

    [DebuggerNonUserCode]
    protected override void Dispose(Boolean disposing)
    {
        try
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent()
    {
        this.components = new Container();
        this.logoBox = new PictureBox();
        this.serialBox = new TextBox();
        this.SetActivateButton(new Button());
        this.SetTrialButton(new Button());
        this.SetBuyLink(new LinkLabel());
        this.SetExpandBox(new CheckBox());
        this.advancedGroupBox = new GroupBox();
        this.hardwareIdBox = new TextBox();
        this.licenseBox = new TextBox();
        this.SetBrowseButton(new Button());
        this.SetRegisterButton(new Button());
        this.statusLabel = new Label();
        this.SetCloseButton(new Button());
        ((System.ComponentModel.ISupportInitialize)this.logoBox).BeginInit();
        this.advancedGroupBox.SuspendLayout();
        this.SuspendLayout();
        this.logoBox.Image = ImageResources.Logo();
        this.logoBox.Location = new Point(10, 10);
        this.logoBox.Size = new Size(80, 80);
        this.logoBox.SizeMode = PictureBoxSizeMode.StretchImage;
        this.logoBox.TabStop = false;
        this.serialBox.Location = new Point(100, 20);
        this.serialBox.Size = new Size(228, 20);
        this.serialBox.TabIndex = 0;
        this.activateButton.Location = new Point(338, 18);
        this.activateButton.Size = new Size(96, 25);
        this.activateButton.TabIndex = 1;
        this.activateButton.UseVisualStyleBackColor = true;
        this.trialButton.Location = new Point(338, 50);
        this.trialButton.Size = new Size(96, 25);
        this.trialButton.TabIndex = 2;
        this.trialButton.UseVisualStyleBackColor = true;
        this.buyLink.AutoSize = true;
        this.buyLink.Location = new Point(100, 55);
        this.buyLink.TabIndex = 3;
        this.buyLink.Visible = false;
        this.expandBox.AutoSize = true;
        this.expandBox.Location = new Point(10, 100);
        this.expandBox.TabIndex = 4;
        this.expandBox.UseVisualStyleBackColor = true;
        this.advancedGroupBox.Controls.Add(this.hardwareIdBox);
        this.advancedGroupBox.Controls.Add(this.licenseBox);
        this.advancedGroupBox.Controls.Add(this.browseButton);
        this.advancedGroupBox.Controls.Add(this.registerButton);
        this.advancedGroupBox.Location = new Point(10, 125);
        this.advancedGroupBox.Size = new Size(424, 110);
        this.advancedGroupBox.TabIndex = 5;
        this.advancedGroupBox.TabStop = false;
        this.advancedGroupBox.Visible = false;
        this.hardwareIdBox.Location = new Point(8, 20);
        this.hardwareIdBox.ReadOnly = true;
        this.hardwareIdBox.Size = new Size(408, 20);
        this.hardwareIdBox.TabIndex = 0;
        this.licenseBox.Location = new Point(8, 50);
        this.licenseBox.Size = new Size(298, 20);
        this.licenseBox.TabIndex = 1;
        this.browseButton.Location = new Point(314, 48);
        this.browseButton.Size = new Size(102, 25);
        this.browseButton.TabIndex = 2;
        this.browseButton.UseVisualStyleBackColor = true;
        this.registerButton.Location = new Point(314, 78);
        this.registerButton.Size = new Size(102, 25);
        this.registerButton.TabIndex = 3;
        this.registerButton.UseVisualStyleBackColor = true;
        this.statusLabel.Location = new Point(10, 245);
        this.statusLabel.Size = new Size(424, 40);
        this.statusLabel.TabIndex = 6;
        this.closeButton.Location = new Point(338, 295);
        this.closeButton.Size = new Size(96, 25);
        this.closeButton.TabIndex = 7;
        this.closeButton.UseVisualStyleBackColor = true;
        this.AutoScaleDimensions = new SizeF(96F, 96F);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.BackColor = Color.White;
        this.ClientSize = new Size(444, 330);
        this.Controls.Add(this.logoBox);
        this.Controls.Add(this.serialBox);
        this.Controls.Add(this.activateButton);
        this.Controls.Add(this.trialButton);
        this.Controls.Add(this.buyLink);
        this.Controls.Add(this.expandBox);
        this.Controls.Add(this.advancedGroupBox);
        this.Controls.Add(this.statusLabel);
        this.Controls.Add(this.closeButton);
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.ShowInTaskbar = false;
        this.StartPosition = FormStartPosition.CenterScreen;
        ((System.ComponentModel.ISupportInitialize)this.logoBox).EndInit();
        this.advancedGroupBox.ResumeLayout(false);
        this.advancedGroupBox.PerformLayout();
        this.ResumeLayout(false);
        this.PerformLayout();

    }

    #region Properties

    internal PictureBox LogoBox()
    {
        return this.logoBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetActivateButton(Button value)
    {
        EventHandler handler = new EventHandler(this.ActivateButton_Click);
        Button button = this.activateButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.activateButton = value;
        button = this.activateButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetTrialButton(Button value)
    {
        EventHandler handler = new EventHandler(this.TrialButton_Click);
        Button button = this.trialButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.trialButton = value;
        button = this.trialButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetBuyLink(LinkLabel value)
    {
        LinkLabelLinkClickedEventHandler handler = new LinkLabelLinkClickedEventHandler(this.BuyLink_LinkClicked);
        LinkLabel link = this.buyLink;
        if (link != null)
        {
            link.LinkClicked -= handler;
        }
        this.buyLink = value;
        link = this.buyLink;
        if (link != null)
        {
            link.LinkClicked += handler;
        }
    }

    internal CheckBox ExpandBox()
    {
        return this.expandBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetExpandBox(CheckBox value)
    {
        EventHandler handler = new EventHandler(this.ExpandBox_CheckedChanged);
        CheckBox box = this.expandBox;
        if (box != null)
        {
            box.CheckedChanged -= handler;
        }
        this.expandBox = value;
        box = this.expandBox;
        if (box != null)
        {
            box.CheckedChanged += handler;
        }
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetBrowseButton(Button value)
    {
        EventHandler handler = new EventHandler(this.BrowseButton_Click);
        Button button = this.browseButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.browseButton = value;
        button = this.browseButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetRegisterButton(Button value)
    {
        EventHandler handler = new EventHandler(this.RegisterButton_Click);
        Button button = this.registerButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.registerButton = value;
        button = this.registerButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetCloseButton(Button value)
    {
        EventHandler handler = new EventHandler(this.CloseButton_Click);
        Button button = this.closeButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.closeButton = value;
        button = this.closeButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    /// <summary>
    /// Gives the buy link its URL and shows it; until then the link stays hidden.
    /// </summary>
    internal void WebsiteUrl(string url)
    {
        this.websiteUrl = url;
        this.buyLink.Visible = true;
    }

    /// <summary>
    /// True disables online serial and trial activation.
    /// </summary>
    internal void HasLicense(bool value)
    {
        this.activateButton.Enabled = !value;
        this.trialButton.Enabled = !value;
    }

    internal void Licensing(TLLInterface value)
    {
        this.licensing = value;
    }

    /// <summary>
    /// Sets the control texts by position: 0 Activate, 1 Trial, 2 buy link, 3 advanced options
    /// check box, 4 advanced options group, 5 Browse, 6 Register, 7 Close. Later entries are not
    /// used.
    /// </summary>
    internal void Messages(List<string> texts)
    {
        Control[] targets = new Control[] { this.activateButton, this.trialButton, this.buyLink, this.expandBox, this.advancedGroupBox, this.browseButton, this.registerButton, this.closeButton };
        for (int i = 0; i < targets.Length && i < texts.Count; i++)
        {
            targets[i].Text = texts[i];
        }
    }

    #endregion

    #region Event Handlers

    private void LicenseForm_Load(Object sender, EventArgs e)
    {
        this.hardwareIdBox.Text = this.licensing.GetActualHardwareID();
    }

    private void ActivateButton_Click(Object sender, EventArgs e)
    {
        this.ShowResult(this.licensing.ActivateSerial(this.serialBox.Text));
    }

    private void TrialButton_Click(Object sender, EventArgs e)
    {
        this.ShowResult(this.licensing.ActivateTrial());
    }

    private void BuyLink_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
    {
        Process.Start(this.websiteUrl);
    }

    private void ExpandBox_CheckedChanged(Object sender, EventArgs e)
    {
        this.advancedGroupBox.Visible = this.expandBox.Checked;
    }

    private void BrowseButton_Click(Object sender, EventArgs e)
    {
        using (OpenFileDialog dialog = new OpenFileDialog())
        {
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                this.licenseBox.Text = dialog.FileName;
            }
        }
    }

    private void RegisterButton_Click(Object sender, EventArgs e)
    {
        this.ShowResult(this.licensing.Register(this.licenseBox.Text));
    }

    private void CloseButton_Click(Object sender, EventArgs e)
    {
        this.Close();
    }

    /// <summary>
    /// Shows a call's result; the success text that TLLInterface returns closes the form with OK.
    /// </summary>
    private void ShowResult(string result)
    {
        this.statusLabel.Text = result;
        if (Operators.CompareString(result, StringResources.Lookup(-204928445), false) == 0)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    #endregion
}
