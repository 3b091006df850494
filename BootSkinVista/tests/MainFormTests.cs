/*
 * Tests run MainForm against the SkinsFolder and InstalledSkin paths from the app settings. The
 * constructor creates those folders, and Dispose removes the skins folder and the installed file
 * after each test; parallel runs are turned off because every test shares these paths. Each test
 * builds .sdboot files with SkinFile.Build and creates the form with command-line switches or
 * none. It then clicks controls through ControlTests.Raise and reads the outcome from the status
 * box or the installed file.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using Brinenor.BootSkinVista.SdBootLib.Tests;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BootSkinVista.Tests
{
	public class MainFormTests : IDisposable
	{
		readonly string _skins = ConfigurationManager.AppSettings["SkinsFolder"];
		readonly string _installed = ConfigurationManager.AppSettings["InstalledSkin"];

		public MainFormTests()
		{
			Directory.CreateDirectory(_skins);
			Directory.CreateDirectory(Path.GetDirectoryName(_installed));
		}

		public void Dispose()
		{
			Directory.Delete(_skins, true);
			// File.Delete raises no error when the file is absent, so tests that install nothing
			// still clean up.
			File.Delete(_installed);
		}

		string Skin(string title)
		{
			// The payload is the ASCII text "WIM " plus the title, so reading the installed file
			// back shows which skin was applied; the returned string is used as the skin's path.
			return SkinFile.Build(Path.Combine(_skins, title + ".sdboot"), title, "Jane Doe", Encoding.ASCII.GetBytes("WIM " + title));
		}

		static T Find<T>(Form form, string name) where T : Control
		{
			// Searches child controls at any depth; Single fails the test unless exactly one
			// control has that name.
			return (T)form.Controls.Find(name, true).Single();
		}

		static BootSkinListItem[] Items(Form form)
		{
			return Find<FlowLayoutPanel>(form, "skinList").Controls.Cast<BootSkinListItem>().ToArray();
		}

		static void Click(Control control)
		{
			ControlTests.Raise(control, "OnClick", EventArgs.Empty);
		}

		static string Status(Form form)
		{
			return Find<TransparentRichTextBox>(form, "statusText").Text;
		}

		[Fact]
		public void InstallAndUninstallSwitchesWorkWithoutTheWindow()
		{
			string skin = Skin("Aurora");

			// The constructor does the install and the uninstall itself, so the form is only
			// created and disposed, never shown. Finding "WIM Aurora" at the InstalledSkin path
			// shows the skin's payload was unpacked there.
			using (new MainForm(new[] { "/install", skin }))
				Assert.Equal("WIM Aurora", File.ReadAllText(_installed));
			using (new MainForm(new[] { "/uninstall" }))
				Assert.False(File.Exists(_installed));
		}

		[Fact]
		public void WindowListsTheSkinsAndLeavesOutFilesThatAreNotSkins()
		{
			Skin("Aurora");
			Skin("Night");
			// broken.sdboot has the right extension but no valid header, and notes.txt has the
			// wrong extension, so neither may appear in the list.
			File.WriteAllText(Path.Combine(_skins, "broken.sdboot"), "not a skin");
			File.WriteAllText(Path.Combine(_skins, "notes.txt"), "not a skin");

			using (MainForm form = new MainForm(new string[0]))
			{
				BootSkinListItem[] items = Items(form);
				// Directory.GetFiles gives no fixed order, so the titles are sorted before they
				// are compared.
				Assert.Equal(new[] { "Aurora", "Night" }, items.Select(i => i.Header.Title).OrderBy(t => t));
				Assert.All(items, i => Assert.Equal(Path.Combine(_skins, i.Header.Title + ".sdboot"), i.FilePath));
				Assert.Equal("No skin selected.", Status(form));

				// Items paint, also one whose header is null.
				using (Bitmap bitmap = new Bitmap(120, 120))
				using (Graphics g = Graphics.FromImage(bitmap))
					foreach (BootSkinListItem item in items.Concat(new[] { new BootSkinListItem("none.sdboot", null) }))
						ControlTests.Raise(item, "OnPaint", new PaintEventArgs(g, item.ClientRectangle));
			}
		}

		[Fact]
		public void ClickSelectsOneSkinThatApplyInstallsAndRestoreRemoves()
		{
			Skin("Aurora");
			Skin("Night");

			using (MainForm form = new MainForm(new string[0]))
			{
				// With nothing selected, Apply must write no file and must ask for a selection
				// instead.
				Click(Find<StateButton>(form, "applyButton"));
				Assert.False(File.Exists(_installed));
				Assert.Contains("Select a skin", Status(form));

				BootSkinListItem aurora = Items(form).Single(i => i.Header.Title == "Aurora");
				BootSkinListItem night = Items(form).Single(i => i.Header.Title == "Night");
				Click(aurora);
				// Clicking Night after Aurora must move the selection rather than add a second
				// one.
				Click(night);
				Assert.True(night.Selected);
				Assert.False(aurora.Selected);
				Assert.Equal("Selected: Night", Status(form));

				Click(Find<StateButton>(form, "applyButton"));
				Assert.Equal("WIM Night", File.ReadAllText(_installed));
				Click(Find<StateButton>(form, "restoreButton"));
				Assert.False(File.Exists(_installed));
			}
		}

		[Fact]
		public void GetMoreSkinsShowsTheServiceAnswerOrItsError()
		{
			using (MainForm form = new MainForm(new string[0]))
			{
				HttpListener service = GetSkinUrlStub.Server.Start("http://127.0.0.1:8090/", "https://skins.example.org/");
				try
				{
					Click(Find<StateButton>(form, "getSkinsButton"));
					Assert.Contains("https://skins.example.org/", WaitForOutcome(form));
				}
				finally
				{
					service.Close();
				}

				// Once the listener is closed, the same call fails, and the new status must be an
				// error rather than the old address.
				Click(Find<StateButton>(form, "getSkinsButton"));
				string error = WaitForOutcome(form);
				Assert.DoesNotContain("skins.example.org", error);
			}
		}

		static string WaitForOutcome(Form form)
		{
			// The status before the click is the baseline. Up to 200 rounds of DoEvents and a 50
			// ms sleep, about 10 seconds, give the asynchronous completion time to run on this
			// thread and change the status. If it never changes, the NotEqual assertion fails.
			string before = Status(form);
			for (int i = 0; i < 200 && Status(form) == before; i++)
			{
				Application.DoEvents();
				System.Threading.Thread.Sleep(50);
			}
			Assert.NotEqual(before, Status(form));
			return Status(form);
		}
	}
}
