/*
 * Hosts each page in its own tab with a matching top-level menu, and shows the pages' info text in
 * a pane docked on the right. The default page must be added first, because each later page is
 * given its skill emulator, and data changes on those pages are passed to the default page as
 * buffs under the page's name. Tab switches run the old tab's leave step and then the new tab's
 * activate step, and closing the form runs each page's UnInitialise.
 */
using System;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Addin.Default;

namespace Tormeria.EmuTools
{
	/// <summary>
	/// The main window: one tab and one menu per page, with the pages' info text on the right.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		public event EventHandler OnInitialiseScreen;

		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.TabControl tabPages;
		private Tormeria.EmuTools.InfoPane infoPane;

		private IAddinDefaultPage defaultPage = null;
		/// <summary>
		/// Multicast delegate that gathers each page's UnInitialise in the order the pages were
		/// added; it is invoked once when the form closes.
		/// </summary>
		private FuncPointer unInitialise = null;
		/// <summary>
		/// Tab whose leave step runs on the next switch; it starts as the first tab added.
		/// </summary>
		private TabPage activeTab = null;

		public MainForm()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.mainMenu = new System.Windows.Forms.MainMenu();
			this.tabPages = new System.Windows.Forms.TabControl();
			this.infoPane = new Tormeria.EmuTools.InfoPane();
			this.SuspendLayout();
			//
			// tabPages
			//
			this.tabPages.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabPages.Name = "tabPages";
			this.tabPages.SelectedIndexChanged += new System.EventHandler(this.tabPages_SelectedIndexChanged);
			//
			// infoPane
			//
			this.infoPane.Dock = System.Windows.Forms.DockStyle.Right;
			this.infoPane.Name = "infoPane";
			this.infoPane.Size = new System.Drawing.Size(220, 480);
			//
			// MainForm
			//
			this.ClientSize = new System.Drawing.Size(1000, 480);
			this.Controls.Add(this.tabPages);
			this.Controls.Add(this.infoPane);
			this.Menu = this.mainMenu;
			this.Name = "MainForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Tormeria EmuTools";
			this.Closed += new System.EventHandler(this.MainForm_Closed);
			this.ResumeLayout(false);
		}
		#endregion

		public void AddDefaultPage(IAddinDefaultPage page)
		{
			RaiseInitialiseScreen(page.Title);
			defaultPage = page;
			page.Initialise(AppDomain.CurrentDomain.BaseDirectory);
			page.OnInfo += new InfoEventHandler(page_OnInfo);
			unInitialise += new FuncPointer(page.UnInitialise);
			AddTab(page.Title, page.Display, (ISaveData)page, page.SubMenu, new FuncPointer(page.Activate), new FuncPointer(page.Leave));
		}

		public void AddPage(IAddinPage page)
		{
			RaiseInitialiseScreen(page.Title);
			// Relies on AddDefaultPage having run, since defaultPage supplies the shared emulator.
			page.SkillEmulator = defaultPage.SkillEmulator;
			page.Initialise(AppDomain.CurrentDomain.BaseDirectory);
			page.OnInfo += new InfoEventHandler(page_OnInfo);
			page.OnDataChanged += new EventHandler(page_OnDataChanged);
			unInitialise += new FuncPointer(page.UnInitialise);
			AddTab(page.Title, page.Display, (ISaveData)page, page.SubMenu, new FuncPointer(page.Activate), new FuncPointer(page.Leave));
		}

		private void RaiseInitialiseScreen(string title)
		{
			if (OnInitialiseScreen != null)
				OnInitialiseScreen("Loading " + title + "...", new EventArgs());
		}

		private void AddTab(string title, UserControl display, ISaveData saveData, MainMenu subMenu, FuncPointer activate, FuncPointer leave)
		{
			TabPage tab = new TabPage(title);
			tab.AutoScroll = true;
			tab.Controls.Add(display);
			// Index 0 holds activate and index 1 holds leave; tabPages_SelectedIndexChanged
			// depends on this order.
			tab.Tag = new FuncPointer[] { activate, leave };
			tabPages.TabPages.Add(tab);
			if (activeTab == null)
				activeTab = tab;

			MenuItem menu = new MenuItem(title);
			mainMenu.MenuItems.Add(menu);
			new LoadSaveMenuItemHandler(saveData, menu, title, saveData.FileExtension);

			if (subMenu != null)
			{
				menu.MenuItems.Add(new MenuItem("-"));
				MenuItem subMenuItem = new MenuItem(title);
				// The page's items are copied into an array and added under a submenu named after
				// the page.
				MenuItem[] items = new MenuItem[subMenu.MenuItems.Count];
				subMenu.MenuItems.CopyTo(items, 0);
				subMenuItem.MenuItems.AddRange(items);
				menu.MenuItems.Add(subMenuItem);
			}
		}

		private void page_OnInfo(string text)
		{
			infoPane.DrawText = text;
		}

		private void page_OnDataChanged(object sender, EventArgs e)
		{
			IAddinPage page = (IAddinPage)sender;
			// The page's Name is the buff source, so a later update from the same page replaces or
			// removes its earlier buffs.
			defaultPage.UpdateBuffs(page.Buffs, page.Name);
		}

		private void tabPages_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (activeTab != null)
				((FuncPointer[])activeTab.Tag)[1]();
			activeTab = tabPages.SelectedTab;
			if (activeTab != null)
				((FuncPointer[])activeTab.Tag)[0]();
		}

		private void MainForm_Closed(object sender, EventArgs e)
		{
			// Null when no page was added.
			if (unInitialise != null)
				unInitialise();
		}
	}
}
