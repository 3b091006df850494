/*
 * Starts the application as a single instance: a second launch without arguments brings the
 * running window forward and exits. A launch with arguments always builds the main form with them.
 * It runs the form only when the first argument is neither /install nor /uninstall, so those two
 * modes end once the form is built.
 */
using System;
using System.Windows.Forms;
using System.Security.Principal;
using System.Diagnostics;
using System.Runtime.InteropServices;


namespace BootSkinVista
{
	internal static class Program
	{

		public enum SC : int
		{
			SC_CLOSE = 0xF060,
			SC_RESTORE = 0xF120,
			SC_MINIMIZE = 0xF020,
		}

		public enum SW : int
		{
			SW_HIDE = 0,
			SW_SHOW = 5,
			SW_SHOWNOACTIVATE = 4,
		}

		[DllImport("user32.dll", SetLastError = true)]
		public static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);
		[DllImport("user32.dll", ExactSpelling = true, SetLastError = true)]
		public static extern IntPtr ShowWindow(IntPtr hWnd, int Show);
		[DllImport("user32.dll")]
		public static extern int SetForegroundWindow(IntPtr hwnd);

		static uint WM_SYSCOMMAND = 0x112;

		/// <summary>
		/// Der Haupteinstiegspunkt für die Anwendung.
		/// </summary>
		[STAThread]
		static void Main(string[] args)
		{

			// A launch with arguments skips this check, so command-line runs can work next to an
			// open window.
			Process[] processes = Process.GetProcessesByName("BootSkin");
			if (processes != null)
				if (processes.Length > 1 && (args == null || args.Length == 0))
				{
					int currentId = Process.GetCurrentProcess().Id;
					// The list includes this process, so the other one is the first of the first
					// two entries whose id differs.
					Process otherProcess = processes[0].Id == currentId ? processes[1] : processes[0];
					IntPtr otherWindow = otherProcess.MainWindowHandle;
					ShowWindow(otherWindow, (int)SW.SW_SHOW);
					// SW_SHOW shows the window at its current size, so SC_RESTORE is sent as well
					// to bring back a minimized window.
					SendMessage(otherWindow, WM_SYSCOMMAND, (IntPtr)SC.SC_RESTORE, IntPtr.Zero);
					SetForegroundWindow(otherWindow);
					return;
				}
			
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			MainForm form = new MainForm(args);
			if (args == null || args.Length == 0 || (args[0] != "/install" && args[0] != "/uninstall"))
				Application.Run(form);
		}


	}
}
