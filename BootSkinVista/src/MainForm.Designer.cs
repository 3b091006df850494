namespace BootSkinVista
{
	partial class MainForm
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.skinList = new System.Windows.Forms.FlowLayoutPanel();
			this.statusText = new BootSkinVista.TransparentRichTextBox();
			this.applyButton = new BootSkinVista.StateButton();
			this.restoreButton = new BootSkinVista.StateButton();
			this.getSkinsButton = new BootSkinVista.StateButton();
			this.SuspendLayout();
			// 
			// skinList
			// 
			this.skinList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.skinList.AutoScroll = true;
			this.skinList.Location = new System.Drawing.Point(8, 8);
			this.skinList.Name = "skinList";
			this.skinList.Size = new System.Drawing.Size(544, 300);
			// 
			// statusText
			// 
			this.statusText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.statusText.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.statusText.Location = new System.Drawing.Point(8, 316);
			this.statusText.Name = "statusText";
			this.statusText.ReadOnly = true;
			this.statusText.Size = new System.Drawing.Size(544, 40);
			// 
			// applyButton
			// 
			this.applyButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.applyButton.Location = new System.Drawing.Point(442, 364);
			this.applyButton.Name = "applyButton";
			this.applyButton.Size = new System.Drawing.Size(110, 28);
			this.applyButton.Text = "Apply";
			this.applyButton.Click += new System.EventHandler(this.ApplyClicked);
			// 
			// restoreButton
			// 
			this.restoreButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.restoreButton.Location = new System.Drawing.Point(326, 364);
			this.restoreButton.Name = "restoreButton";
			this.restoreButton.Size = new System.Drawing.Size(110, 28);
			this.restoreButton.Text = "Restore default";
			this.restoreButton.Click += new System.EventHandler(this.RestoreClicked);
			// 
			// getSkinsButton
			// 
			this.getSkinsButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.getSkinsButton.Location = new System.Drawing.Point(8, 364);
			this.getSkinsButton.Name = "getSkinsButton";
			this.getSkinsButton.Size = new System.Drawing.Size(110, 28);
			this.getSkinsButton.Text = "Get more skins";
			this.getSkinsButton.Click += new System.EventHandler(this.GetSkinsClicked);
			// 
			// MainForm
			// 
			this.ClientSize = new System.Drawing.Size(560, 400);
			this.Controls.Add(this.skinList);
			this.Controls.Add(this.statusText);
			this.Controls.Add(this.applyButton);
			this.Controls.Add(this.restoreButton);
			this.Controls.Add(this.getSkinsButton);
			this.Name = "MainForm";
			this.Text = "BootSkin";
			this.ResumeLayout(false);
		}

		private System.Windows.Forms.FlowLayoutPanel skinList;
		private BootSkinVista.TransparentRichTextBox statusText;
		private BootSkinVista.StateButton applyButton;
		private BootSkinVista.StateButton restoreButton;
		private BootSkinVista.StateButton getSkinsButton;
	}
}
