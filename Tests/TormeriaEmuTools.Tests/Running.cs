/*
 * Builds the whole program in the test process, loading add-ins from the test's base directory and
 * adding the default page and then each add-in's page to the main window. The static helpers find
 * controls by name, raise protected handlers and read private fields through reflection, answer
 * modal dialogs with a polling timer and catch browser launches. Tests run one at a time, because
 * they share Application.OpenForms, the process PATH and a fixed temp file name.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Addin.Default;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Tormeria.EmuTools.Tests
{
	/// <summary>
	/// The program started as AoSkillEmu3.Main starts it, with the window shown, and ways to work
	/// its controls as a user does.
	/// </summary>
	internal class Running : IDisposable
	{
		public readonly MainForm Form = new MainForm();
		public readonly IAddinDefaultPage Page;
		/// <summary>
		/// Holds sender.ToString() from each OnInitialiseScreen event, in the order they fire.
		/// </summary>
		public readonly System.Collections.ArrayList Status = new System.Collections.ArrayList();
		/// <summary>
		/// Add-in pages keyed by their page title.
		/// </summary>
		public readonly System.Collections.Hashtable Addins = new System.Collections.Hashtable();

		public Running()
		{
			// Attached before any page is added, so no event raised while pages are added is
			// missed.
			Form.OnInitialiseScreen += delegate(object sender, EventArgs e) { Status.Add(sender.ToString()); };
			AddinManager addinManager = new AddinManager(AppDomain.CurrentDomain.BaseDirectory);
			addinManager.LoadAddins();
			Page = addinManager.GetDefaultPage();
			Form.AddDefaultPage(Page);
			IAddinPage addin;
			// NextAddin returns null once every add-in has been handed out. A later add-in with
			// the same title replaces the earlier one in Addins.
			while ((addin = addinManager.NextAddin()) != null)
			{
				Form.AddPage(addin);
				Addins[addin.Title] = addin;
			}
			Form.Show();
			// Runs the messages queued by Show before any test reads or drives the window.
			Application.DoEvents();
		}

		public T Find<T>(string name) where T : Control
		{
			return Find<T>(Form, name);
		}

		public static T Find<T>(Control scope, string name) where T : Control
		{
			// Searches every descendant, not just direct children, and takes the first match. A
			// missing name throws IndexOutOfRangeException.
			return (T)scope.Controls.Find(name, true)[0];
		}

		/// <summary>The tab of the page with this title, made the current one.</summary>
		public TabPage Tab(string title)
		{
			// If no tab has the title, the tab that was already selected is returned.
			TabControl tabs = Find<TabControl>("tabPages");
			foreach (TabPage tab in tabs.TabPages)
				if (tab.Text == title)
					tabs.SelectedTab = tab;
			return tabs.SelectedTab;
		}

		public string Text(string label)
		{
			return Find<Label>(label).Text;
		}

		public int Value(string selector)
		{
			// Reads the selector's text box; text that is not a number throws a FormatException.
			return int.Parse(Find<ItemSelectEx>(selector).Controls.Find("txtData", true)[0].Text);
		}

		public MenuItem Menu(params string[] path)
		{
			// Goes down one menu level for each text, so ("Implants", "Clear") means the Clear
			// item under the top-level Implants menu. A text not found at its level fails the
			// test.
			Menu menu = Form.Menu;
			foreach (string text in path)
			{
				MenuItem found = null;
				foreach (MenuItem item in menu.MenuItems)
					if (item.Text == text)
						found = item;
				Assert.True(found != null, "no menu item " + text);
				menu = found;
			}
			return (MenuItem)menu;
		}

		public static void Choose(ComboBox combo, string text)
		{
			// Text not in the list gives -1, which clears the selection.
			combo.SelectedIndex = combo.FindStringExact(text);
		}

		/// <summary>Types a value into a selector and leaves it.</summary>
		public static void Enter(ItemSelectEx selector, int value)
		{
			Control text = selector.Controls.Find("txtData", true)[0];
			text.Text = value.ToString();
			// Raises the text box's Leave handler, as when focus moves away after typing.
			Call(text, "OnLeave", EventArgs.Empty);
		}

		public static void Press(ItemSelectEx selector, string button, int times)
		{
			Control btn = selector.Controls.Find(button, true)[0];
			for (int i = 0; i < times; i++)
			{
				// Each press is a left-button down and up at point (2, 2) on the button.
				MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0);
				Call(btn, "OnMouseDown", e);
				Call(btn, "OnMouseUp", e);
			}
		}

		public static object Call(object target, string method, params object[] args)
		{
			Type type = target.GetType();
			// DeclaredOnly looks at one class at a time, walking up from the runtime type to the
			// first class that declares the method, protected ones included. If no class declares
			// it, the type becomes null and the lookup throws.
			while (type.GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly) == null)
				type = type.BaseType;
			return type.GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly).Invoke(target, args);
		}

		public static object Field(object target, string name)
		{
			Type type = target.GetType();
			// Private fields of a base class are not found when searching from a derived type, so
			// the walk climbs base types until one declares the field.
			while (type.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public) == null)
				type = type.BaseType;
			return type.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(target);
		}

		public string InfoText
		{
			// The text drawn by the inner pane of the info pane.
			get { return (string)Field(Field(Find<InfoPane>("infoPane"), "innerInfoPane1"), "drawText"); }
		}

		/// <summary>Answers the next modal dialog of type T once it is shown.</summary>
		public static void WhenShown<T>(Action<T> answer) where T : Form
		{
			WhenShown(delegate(Form open) { return open is T; }, delegate(Form open) { answer((T)open); });
		}

		/// <summary>Answers the next modal dialog with this title, such as a message box, once it is shown.</summary>
		public static void WhenShown(string title, Action<Form> answer)
		{
			WhenShown(delegate(Form open) { return open.Text == title; }, answer);
		}

		/// <summary>
		/// Polls every 50 ms on the UI thread's timer. That timer keeps firing while a modal dialog
		/// runs its own message loop, so the answer runs inside the open dialog. It stops at the
		/// first visible match; if no such form ever appears, it keeps polling.
		/// </summary>
		private static void WhenShown(Predicate<Form> shown, Action<Form> answer)
		{
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate(object sender, EventArgs e)
			{
				foreach (Form open in Application.OpenForms)
				{
					if (shown(open) && open.Visible)
					{
						timer.Stop();
						answer(open);
						return;
					}
				}
			};
			timer.Start();
		}

		/// <summary>
		/// Runs the action with a browser first on the PATH that notes the address it is given,
		/// and returns that address.
		/// </summary>
		public static string Opened(Action action)
		{
			string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
			System.IO.Directory.CreateDirectory(folder);
			string opened = System.IO.Path.Combine(folder, "opened");
			// A shell script named xdg-open, placed first on PATH, writes its first argument to
			// the "opened" file in the same folder. The ':' separator and chmod assume a Unix-like
			// system.
			System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "xdg-open"), "#!/bin/sh\necho \"$1\" > '" + opened + "'\n");
			System.Diagnostics.Process.Start("chmod", "+x " + System.IO.Path.Combine(folder, "xdg-open")).WaitForExit();
			string path = Environment.GetEnvironmentVariable("PATH");
			Environment.SetEnvironmentVariable("PATH", folder + ":" + path);
			try
			{
				action();
				// Waits up to 50 × 100 ms, five seconds, for the script to run. If it never runs,
				// ReadAllText throws because the file is missing.
				for (int i = 0; i < 50 && !System.IO.File.Exists(opened); i++)
					System.Threading.Thread.Sleep(100);
				return System.IO.File.ReadAllText(opened).Trim();
			}
			finally
			{
				// PATH is restored and the folder deleted even when the action or the wait fails.
				Environment.SetEnvironmentVariable("PATH", path);
				System.IO.Directory.Delete(folder, true);
			}
		}

		public void Dispose()
		{
			// OpenForms is copied into a list first, because closing a form changes the collection
			// while it is being walked.
			foreach (Form open in new System.Collections.ArrayList(Application.OpenForms))
				open.Close();
			Form.Dispose();
		}
	}
}
