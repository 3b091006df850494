using System;
using System.Configuration;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Brinenor.BootSkinVista.SdBootLib;
using BootSkinVista.GetSkinUrl;

namespace BootSkinVista
{
	/// <summary>
	/// Lists the skins of the SkinsFolder setting and installs the selected one at the
	/// InstalledSkin setting. The /install FILE and /uninstall switches do their work here and
	/// Program then never opens the window.
	/// </summary>
	public partial class MainForm : Form
	{
		string _skinsFolder = ConfigurationManager.AppSettings["SkinsFolder"];
		string _installedSkin = ConfigurationManager.AppSettings["InstalledSkin"];
		BootSkinListItem _selected;

		public MainForm(string[] args)
		{
			InitializeComponent();
			// A StateButton disposes its pictures, so each button gets images of its own.
			foreach (StateButton button in new StateButton[] { applyButton, restoreButton, getSkinsButton })
			{
				button.MouseOverStateImage = LoadImage("MouseOver.png");
				button.PressedStateImage = LoadImage("Pressed.png");
				button.SelectedStateImage = LoadImage("Selected.png");
			}

			string command = args != null && args.Length > 0 ? args[0] : null;
			if (command == "/install" || command == "/uninstall")
			{
				string error = command == "/install" ? Install(args.Length > 1 ? args[1] : null) : Uninstall();
				if (error != null)
					MessageBox.Show(error, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			else
				LoadSkins();
		}

		private static Image LoadImage(string name)
		{
			using (Stream stream = typeof(MainForm).Assembly.GetManifestResourceStream("BootSkinVista.Resources." + name))
			using (Image image = Image.FromStream(stream))
				return new Bitmap(image);
		}

		private void LoadSkins()
		{
			foreach (string path in Directory.GetFiles(_skinsFolder, "*.sdboot"))
			{
				BootSkinHeader header;
				try
				{
					header = SdBootLib.GetHeader(path);
				}
				catch (FormatException)
				{
					continue;
				}
				BootSkinListItem item = new BootSkinListItem(path, header);
				item.Size = new Size(120, 120);
				item.Click += SkinClicked;
				skinList.Controls.Add(item);
			}
			ShowStatus(null);
		}

		/// <summary>
		/// Shows the selected skin, then the outcome of the last action when there is one.
		/// </summary>
		private void ShowStatus(string outcome)
		{
			string skin = _selected == null ? "No skin selected." : "Selected: " + _selected.Header.Title;
			statusText.Text = outcome == null ? skin : skin + Environment.NewLine + outcome;
		}

		/// <summary>
		/// Does one action and shows its outcome; returns the error message, or null.
		/// </summary>
		private string Run(Action action, string done)
		{
			try
			{
				action();
				ShowStatus(done);
				return null;
			}
			catch (Exception ex)
			{
				ShowStatus(ex.Message);
				return ex.Message;
			}
		}

		private string Install(string path)
		{
			return Run(delegate
			{
				string wim = SdBootLib.UnPackWim(path);
				File.Copy(wim, _installedSkin, true);
				File.Delete(wim);
			}, "Installed " + path);
		}

		private string Uninstall()
		{
			return Run(delegate { File.Delete(_installedSkin); }, "Default boot screen restored.");
		}

		private void SkinClicked(object sender, EventArgs e)
		{
			foreach (BootSkinListItem item in skinList.Controls)
				item.Selected = item == sender;
			_selected = (BootSkinListItem)sender;
			ShowStatus(null);
		}

		private void ApplyClicked(object sender, EventArgs e)
		{
			if (_selected == null)
				ShowStatus("Select a skin to apply.");
			else
				Install(_selected.FilePath);
		}

		private void RestoreClicked(object sender, EventArgs e)
		{
			Uninstall();
		}

		private void GetSkinsClicked(object sender, EventArgs e)
		{
			SkinUrlService service = new SkinUrlService();
			service.GetSkinURLCompleted += SkinUrlReceived;
			service.GetSkinURLAsync();
		}

		private void SkinUrlReceived(object sender, GetSkinURLCompletedEventArgs e)
		{
			((SkinUrlService)sender).Dispose();
			if (e.Error != null)
				ShowStatus(e.Error.Message);
			else
			{
				try
				{
					Process.Start(e.Result);
					ShowStatus("Opened " + e.Result);
				}
				catch (Exception ex)
				{
					ShowStatus(ex.Message + ": " + e.Result);
				}
			}
		}
	}
}
