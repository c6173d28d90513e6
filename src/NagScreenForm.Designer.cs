using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using JalteVex.EasyIntegration;

[DesignerGenerated]
internal sealed class NagScreenForm : Form
{
    private IContainer components;

    private Label titleLabel;

    private PictureBox logoBox;

    private GroupBox detailsGroupBox;

    private Label moreInfoLabel;

    private Button ignoreButton;

    private Timer countdownTimer;

    private Button registerButton;

    private Label messageLabel;

    private int elapsedSeconds = 0;

    public int CountdownSeconds = 5;

    public string MoreInfoUrl = String.Empty;

    private bool canClose = false;

    internal TLLInterface licensing = null;

    public NagScreenForm() 
    {
        this.Load += new EventHandler(NagScreenForm_Load);
        this.FormClosing += new FormClosingEventHandler(NagScreenForm_FormClosing);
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
        this.SetTitleLabel(new Label());
        this.SetLogoBox(new PictureBox());
        this.SetDetailsGroupBox(new GroupBox());
        this.SetMessageLabel(new Label());
        this.SetMoreInfoLabel(new Label());
        this.SetIgnoreButton(new Button());
        this.SetCountdownTimer(new Timer(this.components));
        this.SetRegisterButton(new Button());
        ((System.ComponentModel.ISupportInitialize)this.logoBox).BeginInit();
        this.detailsGroupBox.SuspendLayout();
        this.SuspendLayout();
        this.titleLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        this.titleLabel.Font = new Font(StringResources.Lookup(-204915007), 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(238)));
        this.titleLabel.Location = new Point(94, 10);
        this.titleLabel.Margin = new Padding(2, 0, 2, 0);
        this.titleLabel.Name = StringResources.Lookup(-204914990);
        this.titleLabel.Size = new Size(338, 80);
        this.titleLabel.TabIndex = 3;
        this.titleLabel.Text = StringResources.Lookup(-204925983);
        this.titleLabel.TextAlign = ContentAlignment.MiddleCenter;
        this.logoBox.Image = ImageResources.Logo();
        this.logoBox.Location = new Point(10, 10);
        this.logoBox.Margin = new Padding(2);
        this.logoBox.Name = StringResources.Lookup(-204915021);
        this.logoBox.Size = new Size(80, 80);
        this.logoBox.SizeMode = PictureBoxSizeMode.StretchImage;
        this.logoBox.TabIndex = 2;
        this.logoBox.TabStop = false;
        this.detailsGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        this.detailsGroupBox.Controls.Add(this.messageLabel);
        this.detailsGroupBox.Font = new Font(StringResources.Lookup(-204915007), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(238)));
        this.detailsGroupBox.Location = new Point(10, 106);
        this.detailsGroupBox.Margin = new Padding(2);
        this.detailsGroupBox.Name = StringResources.Lookup(-204914863);
        this.detailsGroupBox.Padding = new Padding(2);
        this.detailsGroupBox.Size = new Size(425, 130);
        this.detailsGroupBox.TabIndex = 7;
        this.detailsGroupBox.TabStop = false;
        this.detailsGroupBox.Text = StringResources.Lookup(-204926902);
        this.messageLabel.Dock = DockStyle.Fill;
        this.messageLabel.Location = new Point(2, 17);
        this.messageLabel.Name = StringResources.Lookup(-204915332);
        this.messageLabel.Size = new Size(421, 111);
        this.messageLabel.TabIndex = 0;
        this.moreInfoLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        this.moreInfoLabel.AutoSize = true;
        this.moreInfoLabel.Cursor = Cursors.Hand;
        this.moreInfoLabel.Font = new Font(StringResources.Lookup(-204914881), 9F, FontStyle.Bold | FontStyle.Underline, GraphicsUnit.Point, ((Byte)(238)));
        this.moreInfoLabel.ForeColor = Color.Blue;
        this.moreInfoLabel.Location = new Point(12, 256);
        this.moreInfoLabel.Margin = new Padding(2, 0, 2, 0);
        this.moreInfoLabel.Name = StringResources.Lookup(-204914873);
        this.moreInfoLabel.Size = new Size(81, 15);
        this.moreInfoLabel.TabIndex = 6;
        this.moreInfoLabel.Text = StringResources.Lookup(-204926939);
        this.ignoreButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.ignoreButton.Enabled = false;
        this.ignoreButton.Location = new Point(328, 253);
        this.ignoreButton.Margin = new Padding(2);
        this.ignoreButton.Name = StringResources.Lookup(-204914899);
        this.ignoreButton.Size = new Size(106, 25);
        this.ignoreButton.TabIndex = 5;
        this.ignoreButton.Text = StringResources.Lookup(-204930678);
        this.ignoreButton.UseVisualStyleBackColor = true;
        this.countdownTimer.Enabled = true;
        this.countdownTimer.Interval = 1000;
        this.registerButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        this.registerButton.Location = new Point(217, 253);
        this.registerButton.Margin = new Padding(2);
        this.registerButton.Name = StringResources.Lookup(-204915326);
        this.registerButton.Size = new Size(106, 25);
        this.registerButton.TabIndex = 8;
        this.registerButton.Text = StringResources.Lookup(-204926976);
        this.registerButton.UseVisualStyleBackColor = true;
        this.AutoScaleDimensions = new SizeF(96F, 96F);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.BackColor = Color.White;
        this.ClientSize = new Size(444, 286);
        this.Controls.Add(this.registerButton);
        this.Controls.Add(this.detailsGroupBox);
        this.Controls.Add(this.moreInfoLabel);
        this.Controls.Add(this.ignoreButton);
        this.Controls.Add(this.titleLabel);
        this.Controls.Add(this.logoBox);
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.Margin = new Padding(2);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringResources.Lookup(-204915300);
        this.ShowInTaskbar = false;
        this.StartPosition = FormStartPosition.CenterScreen;
        this.Text = StringResources.Lookup(-204926000);
        ((System.ComponentModel.ISupportInitialize)this.logoBox).EndInit();
        this.detailsGroupBox.ResumeLayout(false);
        this.ResumeLayout(false);
        this.PerformLayout();

    }

    #region Properties

    internal Label TitleLabel()
    {
        return this.titleLabel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetTitleLabel(Label value)
    {
        this.titleLabel = value;
    }

    internal PictureBox LogoBox()
    {
        return this.logoBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetLogoBox(PictureBox value)
    {
        this.logoBox = value;
    }

    internal GroupBox DetailsGroupBox()
    {
        return this.detailsGroupBox;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetDetailsGroupBox(GroupBox value)
    {
        this.detailsGroupBox = value;
    }

    internal Label MoreInfoLabel()
    {
        return this.moreInfoLabel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetMoreInfoLabel(Label value)
    {
        EventHandler handler = new EventHandler(this.MoreInfoLabel_Click);
        Label label = this.moreInfoLabel;
        if (label != null)
        {
            label.Click -= handler;
        }
        this.moreInfoLabel = value;
        label = this.moreInfoLabel;
        if (label != null)
        {
            label.Click += handler;
        }
    }

    internal Button IgnoreButton()
    {
        return this.ignoreButton;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetIgnoreButton(Button value)
    {
        EventHandler handler = new EventHandler(this.IgnoreButton_Click);
        Button button = this.ignoreButton;
        if (button != null)
        {
            button.Click -= handler;
        }
        this.ignoreButton = value;
        button = this.ignoreButton;
        if (button != null)
        {
            button.Click += handler;
        }
    }

    internal Timer CountdownTimer()
    {
        return this.countdownTimer;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetCountdownTimer(Timer value)
    {
        EventHandler handler = new EventHandler(this.CountdownTimer_Tick);
        Timer timer = this.countdownTimer;
        if (timer != null)
        {
            timer.Tick -= handler;
        }
        this.countdownTimer = value;
        timer = this.countdownTimer;
        if (timer != null)
        {
            timer.Tick += handler;
        }
    }

    internal Button RegisterButton()
    {
        return this.registerButton;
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

    internal Label MessageLabel()
    {
        return this.messageLabel;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetMessageLabel(Label value)
    {
        this.messageLabel = value;
    }

    #endregion

    #region Event Handlers

    private void NagScreenForm_Load(Object sender, EventArgs e)
    {
        if (Operators.CompareString(this.licensing.NagScreenConfig.PurchaseLink, String.Empty, false) == 0)
        {
            this.MoreInfoLabel().Visible = false;
        }
        else
        {
            this.MoreInfoLabel().Visible = true;
        }
        if (this.licensing.NagScreenConfig.Icon != null)
        {
            this.LogoBox().Image = this.licensing.NagScreenConfig.Icon;
        }
        if (Operators.CompareString(this.licensing.NagScreenConfig.MoreInformationText, String.Empty, false) == 0)
        {
            this.Height -= this.DetailsGroupBox().Height;
            this.DetailsGroupBox().Visible = false;
        }
        if (this.CountdownSeconds > 0)
        {
            this.IgnoreButton().Text = Conversions.ToString(this.CountdownSeconds - this.elapsedSeconds);
        }
        else
        {
            this.CountdownTimer().Enabled = false;
            this.IgnoreButton().Text = this.licensing.NagScreenConfig.OKButtonText;
            this.IgnoreButton().Enabled = true;
            canClose = true;
        }
        this.PerformAutoScale();
    }

    private void CountdownTimer_Tick(Object sender, EventArgs e)
    {
        this.elapsedSeconds++;
        if (this.elapsedSeconds >= this.CountdownSeconds)
        {
            this.CountdownTimer().Enabled = false;
            this.IgnoreButton().Enabled = true;
            this.IgnoreButton().Text = this.licensing.NagScreenConfig.OKButtonText;
            canClose = true;
            if (this.licensing.NagScreenConfig.AutoClose && this.licensing.NagScreenConfig.CloseTimeout > 0)
            {
                this.Close();
                return;
            }
        }
        else
        {
            this.IgnoreButton().Text = Conversions.ToString(this.CountdownSeconds - this.elapsedSeconds);
        }
    }

    private void MoreInfoLabel_Click(Object sender, EventArgs e)
    {
        Process.Start(this.MoreInfoUrl);
    }

    private void IgnoreButton_Click(Object sender, EventArgs e)
    {
        this.DialogResult = DialogResult.Ignore;
        this.Close();
    }

    private void RegisterButton_Click(Object sender, EventArgs e)
    {
        if (this.licensing.ShowRegistrationForm() == DialogResult.OK)
        {
            canClose = true;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    private void NagScreenForm_FormClosing(Object sender, FormClosingEventArgs e)
    {
        if (!canClose)
        {
            e.Cancel = true;
        }
    }

    #endregion
}
