/*
 * Starts the application by building the main form and showing a splash form with a wait cursor
 * while addins are loaded from the application's base directory. A default page and then each
 * addin page are added to the main form before its message loop runs. The splash shows text from
 * the main form's initialise-screen events and closes when the main form loads.
 */
using System;
using Tormeria.EmuTools.Interface.Addin;

namespace Tormeria.EmuTools
{
	public class AoSkillEmu3
	{
		private static StartupForm formSplash = null;

		[STAThread]
		static void Main()
		{
			MainForm form = new MainForm();

			form.OnInitialiseScreen += new EventHandler(form_OnInitialiseScreen);

			// Show in between step
			form.Load += new EventHandler(form_Load);
			formSplash = new StartupForm();
			formSplash.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			formSplash.Show();

			// Lets the splash paint before addin loading blocks the thread.
			System.Windows.Forms.Application.DoEvents();

			AddinManager addinManager = new AddinManager(AppDomain.CurrentDomain.BaseDirectory);

			addinManager.LoadAddins();

			// With no addin keys, not even the default page is added.
			if (addinManager.AddinKeys().Length > 0)
			{
				form.AddDefaultPage(addinManager.GetDefaultPage());
				IAddinPage addin = null;

				// NextAddin returning null ends the loop.
				while ((addin = addinManager.NextAddin()) != null)
				{
					form.AddPage(addin);
				}
			}

			addinManager = null;

			System.Windows.Forms.Application.Run(form);
		}

		private static void form_Load(object sender, EventArgs e)
		{
			// Clearing the field after closing stops later screen events from writing to the
			// closed splash.
			if (formSplash != null)
			{
				formSplash.Cursor = System.Windows.Forms.Cursors.Default;
				formSplash.Close();
				formSplash = null;
			}
		}

		private static void form_OnInitialiseScreen(object sender, EventArgs e)
		{
			if (formSplash != null)
			{
				// The sender's string form is the status text shown.
				formSplash.SetDisplay(sender.ToString());
			}
		}
	}
}
