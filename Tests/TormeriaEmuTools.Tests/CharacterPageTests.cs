/*
 * Exercises the Character page, which is the default add-in, through a Running program. The tests
 * cover start-up status and tab and menu order, add-in ordering from addins.xml, and how breed,
 * profession and level set IP, title level, Life and Nano. They also cover IP spent on abilities
 * and skills up to their caps, the My Skills dialog and its type-ahead search, the Character
 * submenu, the Total Stats form, save, load and clear, the info pane, and UpdateBuffs. Selector
 * and Shown read the skill rows in the inner pane of panSkills; SetMySkills registers a SkillAdder
 * handler and then clicks btnMySkills.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using Tormeria.EmuTools.Interface.Addin;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class CharacterPageTests
	{
		[Fact]
		public void Start_ShowsSplashStatusThenCharacterTabAndMenu()
		{
			using (Running program = new Running())
			{
				// One status message per add-in, in the order the add-ins load.
				Assert.Equal(new object[] { "Loading Character...", "Loading Perks...", "Loading AI Perks...", "Loading Armor...", "Loading Utilities...", "Loading Buffs...", "Loading Implants..." }, program.Status.ToArray());
				TabControl tabs = program.Find<TabControl>("tabPages");
				Assert.Equal("Character", tabs.TabPages[0].Text);
				Assert.Equal("Perks", tabs.TabPages[1].Text);
				Assert.Equal("AI Perks", tabs.TabPages[2].Text);
				MenuItem menu = program.Menu("Character");
				string[] items = new string[menu.MenuItems.Count];
				for (int i = 0; i < items.Length; i++)
					items[i] = menu.MenuItems[i].Text;
				// The "-" entries are menu separators.
				Assert.Equal(new string[] { "Load Data", "Save Data", "-", "Clear", "-", "Character" }, items);
				Assert.Equal(7, program.Menu("Character", "Character").MenuItems.Count);
				// A default level-1 character starts with 1500 IP.
				Assert.Equal("IP: 1500", program.Text("lblIP"));
			}
		}

		[Fact]
		public void AddinManager_HandsOnTheAddinsInOrder_WhateverGapsTheOrdersLeave()
		{
			// A temp folder with a random name holds an addindirectory file that points at the
			// test's base directory, and an addins.xml; AddinManager reads both from that folder.
			string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
			System.IO.Directory.CreateDirectory(folder);
			try
			{
				System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "addindirectory"), AppDomain.CurrentDomain.BaseDirectory + "\n");
				// The orders are 0, 5 and 2, out of file order and with gaps. GetDefaultPage
				// returns the order-0 page, NextAddin returns the rest by ascending order (2, then
				// 5), and it returns null after the last one.
				System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "addins.xml"), "<addins>"
					+ "<addin assembly=\"TormeriaEmuTools.exe\" typename=\"Tormeria.EmuTools.DefaultPage\" order=\"0\"/>"
					+ "<addin assembly=\"TormeriaEmuToolsAIPerks.dll\" typename=\"Tormeria.EmuTools.AIPerks.PerksPage\" order=\"5\"/>"
					+ "<addin assembly=\"TormeriaEmuToolsPerks.dll\" typename=\"Tormeria.EmuTools.Perks.PerksPage\" order=\"2\"/></addins>");
				AddinManager addins = new AddinManager(folder);
				addins.LoadAddins();
				Assert.Equal("Character", addins.GetDefaultPage().Title);
				Assert.Equal("Perks", addins.NextAddin().Title);
				Assert.Equal("AI Perks", addins.NextAddin().Title);
				Assert.Null(addins.NextAddin());
			}
			finally
			{
				// Recursive delete in finally, so the temp folder is removed even when an assert
				// throws.
				System.IO.Directory.Delete(folder, true);
			}
		}

		[Fact]
		public void ChoosingBreedProfessionAndLevel_UpdatesIpTitleLifeAndNano()
		{
			using (Running program = new Running())
			{
				Assert.Equal("Life: 38", program.Text("lblLife"));
				Assert.Equal("Nano: 28", program.Text("lblNano"));
				Running.Choose(program.Find<ComboBox>("cbBreeds"), "Nanomage");
				Running.Choose(program.Find<ComboBox>("cbProfessions"), "Doctor");
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 15);

				Assert.Equal("IP: 61500", program.Text("lblIP"));
				Assert.Equal("Title lvl: 2", program.Text("lblTitleLevel"));
				Assert.Equal("Life: 113", program.Text("lblLife"));
				Assert.Equal("Nano: 166", program.Text("lblNano"));
			}
		}

		[Fact]
		public void RaisingAnAbility_SpendsIpAndStopsAtItsCap()
		{
			using (Running program = new Running())
			{
				ItemSelectEx strength = program.Find<ItemSelectEx>("selStrength");
				// Press clicks the button the given number of times. Raising strength from 6 to 7
				// costs 12 IP (1500 to 1488). Three more presses only reach 8, the cap at this
				// level, for 14 more (1474). One press left refunds those 14.
				Running.Press(strength, "btnRight", 1);
				Assert.Equal(7, program.Value("selStrength"));
				Assert.Equal("IP: 1488", program.Text("lblIP"));

				Running.Press(strength, "btnRight", 3);
				Assert.Equal(8, program.Value("selStrength"));
				Assert.Equal("IP: 1474", program.Text("lblIP"));

				Running.Press(strength, "btnLeft", 1);
				Assert.Equal(7, program.Value("selStrength"));
				Assert.Equal("IP: 1488", program.Text("lblIP"));
			}
		}

		[Fact]
		public void CategoryList_ShowsEachCategorysSkills_AndASkillSelectorStopsAtItsCap()
		{
			using (Running program = new Running())
			{
				ListBox categories = program.Find<ListBox>("lstSkillList");
				categories.SelectedIndex = categories.FindStringExact("Melee");
				Assert.Equal(new string[] { "MartialArts", "1hBlunt", "1hEdged", "Brawl" }, Shown(program));

				categories.SelectedIndex = categories.FindStringExact("Ranged");
				Assert.Equal(new string[] { "Pistol", "Rifle", "AssaultRifle" }, Shown(program));

				ItemSelectEx assaultRifle = Selector(program, "AssaultRifle");
				// AssaultRifle goes from 6 to 7 for 5 IP. Six more presses stop at 11, its cap, so
				// only four of them count, costing 30 more (1495 to 1465).
				Running.Press(assaultRifle, "btnRight", 1);
				Assert.Equal("7", assaultRifle.Controls.Find("txtData", true)[0].Text);
				Assert.Equal("IP: 1495", program.Text("lblIP"));
				Running.Press(assaultRifle, "btnRight", 6);
				Assert.Equal("11", assaultRifle.Controls.Find("txtData", true)[0].Text);
				Assert.Equal("IP: 1465", program.Text("lblIP"));
			}
		}

		internal static ItemSelectEx Selector(Running program, string skill)
		{
			// Finds the first control named itemSelectInnerPane1 anywhere under panSkills and
			// casts each child to ItemSelectEx, so every child must be one; returns the row whose
			// SkillName matches, or null.
			foreach (Control control in program.Find<Panel>("panSkills").Controls.Find("itemSelectInnerPane1", true)[0].Controls)
				if (((ItemSelectEx)control).SkillName == skill)
					return (ItemSelectEx)control;
			return null;
		}

		private static string[] Shown(Running program)
		{
			Control inner = program.Find<Panel>("panSkills").Controls.Find("itemSelectInnerPane1", true)[0];
			string[] names = new string[inner.Controls.Count];
			for (int i = 0; i < names.Length; i++)
				names[i] = ((ItemSelectEx)inner.Controls[i]).SkillName;
			return names;
		}

		/// <summary>
		/// Same dialog steps as the Buffs page's WhenAdding, but it finds controls with
		/// Controls.Find and opens the dialog itself through btnMySkills.
		/// </summary>
		private static void SetMySkills(Running program, params string[] skills)
		{
			Running.WhenShown<SkillAdder>(delegate(SkillAdder dialog)
			{
				ListBox available = (ListBox)dialog.Controls.Find("lstNot", true)[0];
				foreach (string skill in skills)
				{
					available.SelectedIndex = available.FindStringExact(skill);
					((Button)dialog.Controls.Find("btnAdd", true)[0]).PerformClick();
				}
				dialog.btnOK.PerformClick();
			});
			program.Find<Button>("btnMySkills").PerformClick();
		}

		[Fact]
		public void SetMySkills_ShowsTheChosenSkillsUnderMySkills()
		{
			using (Running program = new Running())
			{
				SetMySkills(program, "Pistol", "Treatment");
				// After OK, the category list switches to My Skills and shows the chosen skills in
				// the order given.
				Assert.Equal("My Skills", program.Find<ListBox>("lstSkillList").SelectedItem.ToString());
				Assert.Equal(new string[] { "Pistol", "Treatment" }, Shown(program));

				// Each search box selects the first skill that starts with all that is typed in it.
				string[] selected = new string[3];
				Running.WhenShown<SkillAdder>(delegate(SkillAdder dialog)
				{
					// "Br" selects Brawl in the available list. "Ps" then selects
					// PsychologicalModification, since Pistol is already chosen and does not start
					// with "Ps". The same text in the displayed list selects it again for removal,
					// so Brawl is the only skill added.
					selected[0] = Typed(dialog, "txtNot", "lstNot", "Br");
					((Button)dialog.Controls.Find("btnAdd", true)[0]).PerformClick();
					selected[1] = Typed(dialog, "txtNot", "lstNot", "Ps");
					((Button)dialog.Controls.Find("btnAdd", true)[0]).PerformClick();
					selected[2] = Typed(dialog, "txtDisplayed", "lstDisplayed", "Ps");
					((Button)dialog.Controls.Find("btnRemove", true)[0]).PerformClick();
					dialog.btnOK.PerformClick();
				});
				program.Find<Button>("btnMySkills").PerformClick();
				Assert.Equal(new string[] { "Brawl", "PsychologicalModification", "PsychologicalModification" }, selected);
				Assert.Equal(new string[] { "Brawl", "Pistol", "Treatment" }, Shown(program));
			}
		}

		/// <summary>Types the keys into a search box as the keyboard does, and returns what its list selects.</summary>
		private static string Typed(Form dialog, string box, string list, string keys)
		{
			// Empties the box, then hands each character to the box's WndProc by reflection as a
			// window message carrying the character code, so the box's key handling runs for every
			// keystroke. Reading Handle creates the window handle if it does not exist yet.
			Control search = dialog.Controls.Find(box, true)[0];
			search.Text = string.Empty;
			foreach (char key in keys)
				Running.Call(search, "WndProc", Message.Create(search.Handle, 0x0102, (IntPtr)key, IntPtr.Zero));
			object item = ((ListBox)dialog.Controls.Find(list, true)[0]).SelectedItem;
			// Returns null when the list ends with nothing selected.
			return item == null ? null : item.ToString();
		}

		[Fact]
		public void CharacterSubmenu_MaxAndMinAbilitiesAndMySkills()
		{
			using (Running program = new Running())
			{
				SetMySkills(program, "Pistol");
				// Max Abilities takes all six abilities from 6 to 8 at 12 + 14 IP each, so 6 × 26
				// = 156 is spent and 1344 remains.
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				foreach (string ability in new string[] { "selStrength", "selAgility", "selStamina", "selIntelligence", "selSense", "selPsychic" })
					Assert.Equal(8, program.Value(ability));
				Assert.Equal("IP: 1344", program.Text("lblIP"));

				program.Menu("Character", "Character", "Max MySkills").PerformClick();
				// Max MySkills lifts Pistol to its cap of 11 and Min MySkills returns it to 6; Min
				// Abilities then refunds everything back to 1500.
				Assert.Equal("11", Selector(program, "Pistol").Controls.Find("txtData", true)[0].Text);

				program.Menu("Character", "Character", "Min MySkills").PerformClick();
				Assert.Equal("6", Selector(program, "Pistol").Controls.Find("txtData", true)[0].Text);

				program.Menu("Character", "Character", "Min Abilities").PerformClick();
				Assert.Equal(6, program.Value("selStrength"));
				Assert.Equal("IP: 1500", program.Text("lblIP"));
			}
		}

		[Fact]
		public void ShowAllStatsForm_ListsEveryStat_AndKeepsThemOnResize()
		{
			using (Running program = new Running())
			{
				program.Menu("Character", "Character", "Show All Stats Form").PerformClick();
				Form stats = null;
				// Picks the form from Application.OpenForms by its caption; widening it checks
				// that a resize keeps the list intact.
				foreach (Form open in Application.OpenForms)
					if (open.Text == "Total Stats")
						stats = open;
				Assert.NotNull(stats);
				stats.Width += 40;
				Interface.Data.IEffects shown = (Interface.Data.IEffects)Running.Field(Running.Field(stats, "effectsSummary1"), "effects");
				// The summary's private effects field must hold one entry per character skill, and
				// effect 1 matches the 38 shown as Life.
				Assert.Equal(program.Page.SkillEmulator.Character.Skills.Count, shown.Count());
				Assert.Equal(38, shown.GetByID(1).Value);
			}
		}

		[Fact]
		public void SaveDataThenLoadData_BringsBackTheCharacter_AndClearResetsTheRaisedValues()
		{
			XmlDocument saved;
			using (Running program = new Running())
			{
				Running.Choose(program.Find<ComboBox>("cbBreeds"), "Atrox");
				Running.Choose(program.Find<ComboBox>("cbProfessions"), "Martial Artist");
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 10);
				SetMySkills(program, "Brawl");
				Running.Press(program.Find<ItemSelectEx>("selStrength"), "btnRight", 2);
				Running.Press(Selector(program, "Brawl"), "btnRight", 3);
				// Saved from this instance and loaded into a fresh one after this one is disposed.
				saved = ((ISaveData)program.Page).SaveData();
			}

			using (Running program = new Running())
			{
				((ISaveData)program.Page).LoadData(saved);
				Assert.Equal(10, program.Value("selLevel"));
				Assert.Equal("Atrox", program.Find<ComboBox>("cbBreeds").Text);
				Assert.Equal("Martial Artist", program.Find<ComboBox>("cbProfessions").Text);
				// Two presses take strength from 6 to 8, and three take Brawl from 6 to 9.
				Assert.Equal(8, program.Value("selStrength"));
				Assert.Equal(new string[] { "Brawl" }, Shown(program));
				Assert.Equal("9", Selector(program, "Brawl").Controls.Find("txtData", true)[0].Text);
				// The IP label must equal the IP available minus the IP used after the load.
				Assert.Equal(program.Text("lblIP"), "IP: " + (program.Page.SkillEmulator.Character.IPAvailable - program.Page.SkillEmulator.Character.IPUsed));
				Assert.NotEqual(0, program.Page.SkillEmulator.Character.IPUsed);

				// Clear resets raised abilities and skills to 6 and brings IPUsed to 0.
				program.Menu("Character", "Clear").PerformClick();
				Assert.Equal(6, program.Value("selStrength"));
				Assert.Equal("6", Selector(program, "Brawl").Controls.Find("txtData", true)[0].Text);
				Assert.Equal(0, program.Page.SkillEmulator.Character.IPUsed);
			}
		}

		[Fact]
		public void InfoPane_ShowsLifeNanoAndAFocusedAbility_AndClearsOnLeave()
		{
			using (Running program = new Running())
			{
				Label life = program.Find<Label>("lblLife");
				// A mouse move with no buttons at (2, 2) fills the info pane with a "name = value"
				// line; leaving the label or losing focus empties it.
				Running.Call(life, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 2, 2, 0));
				Assert.StartsWith("Life = 38\n", program.InfoText);
				Running.Call(life, "OnMouseLeave", EventArgs.Empty);
				Assert.Equal(string.Empty, program.InfoText);

				Running.Call(program.Find<Label>("lblNano"), "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 2, 2, 0));
				Assert.StartsWith("Nano = 28\n", program.InfoText);

				ItemSelectEx strength = program.Find<ItemSelectEx>("selStrength");
				Running.Call(strength, "OnGotFocus", EventArgs.Empty);
				Assert.StartsWith("Strength = 6\n", program.InfoText);
				Running.Call(strength, "OnLostFocus", EventArgs.Empty);
				Assert.Equal(string.Empty, program.InfoText);
			}
		}

		[Fact]
		public void BuffsHandedToUpdateBuffs_ShowInTotalStatsAndLifeUnderTheirSource()
		{
			using (Running program = new Running())
			{
				Effects buffs = new Effects();
				buffs.Add(new Effect(1, 100));
				buffs.Add(new Effect(16, 5));
				// Effect 1 at 100 lifts Life from 38 to 138, and effect 16 at 5 lifts strength
				// from 6 to 11; the total summary shows both.
				program.Page.UpdateBuffs(buffs, "Test");
				Assert.Equal("Life: 138", program.Text("lblLife"));
				Assert.Equal(11, program.Value("selStrength"));
				Interface.Data.IEffects total = (Interface.Data.IEffects)Running.Field(program.Find<Control>("effectsSummary1").Controls[0], "effects");
				Assert.Equal(138, total.GetByID(1).Value);
				Assert.Equal(11, total.GetByID(16).Value);

				// A second call for the same source with an empty set replaces the earlier buffs,
				// so both values return to their starting numbers.
				program.Page.UpdateBuffs(new Effects(), "Test");
				Assert.Equal("Life: 38", program.Text("lblLife"));
				Assert.Equal(6, program.Value("selStrength"));
			}
		}
	}
}
