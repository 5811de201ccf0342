/*
 * Drives the Implants page of a fully started program through its own controls and checks what the
 * page shows, the buffs it passes on and what it saves. Helpers find each implant slot as the
 * control named "imp" plus the location, pick its shiny, bright and faded cluster combos and then
 * type its QL. Each test builds a fresh Running and disposes it, so no page state carries from one
 * test to the next. Tests that open a dialog register the answer with Running.WhenShown before
 * clicking the button, because the click shows the dialog modally and returns only once it has
 * closed.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Xsl;
using Tormeria.EmuTools.Implants;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class ImplantsPageTests
	{
		/// <summary>
		/// Joins the prefix to the location, so "Head" finds the control "impHead"; a name with no
		/// such control throws inside Running.Find.
		/// </summary>
		private static Control Location(TabPage page, string location)
		{
			return Running.Find<Control>(page, "imp" + location);
		}

		/// <summary>
		/// Sets all three combos before typing the QL, so the combo values read afterwards are the
		/// ones for that QL. A null cluster name leaves that socket on its first entry.
		/// </summary>
		private static void Cluster(TabPage page, string location, string shiny, string bright, string faded, int ql)
		{
			Control loc = Location(page, location);
			Pick(loc, "cbShiny", shiny);
			Pick(loc, "cbBright", bright);
			Pick(loc, "cbFaded", faded);
			Running.Enter(Running.Find<ItemSelectEx>(loc, "selQL"), ql);
		}

		/// <summary>
		/// Entries show a cluster name, a space and its value, such as "Treatment 72", so matching
		/// on the name plus a space picks the right entry at any QL. The loop runs to the end, so
		/// the last match wins, and no match leaves the selection as it was. With a null name the
		/// prefix tested is a single space, so index 0 is chosen unless a later entry starts with a
		/// space.
		/// </summary>
		private static void Pick(Control loc, string combo, string cluster)
		{
			ComboBox box = Running.Find<ComboBox>(loc, combo);
			for (int i = 0; i < box.Items.Count; i++)
				if (box.Items[i].ToString().StartsWith(cluster + " ") || (cluster == null && i == 0))
					box.SelectedIndex = i;
		}

		/// <summary>
		/// The combo's Text is the whole shown entry, name and value together, such as "Rifle 29".
		/// </summary>
		private static string Shown(Control loc, string combo)
		{
			return Running.Find<ComboBox>(loc, combo).Text;
		}

		/// <summary>
		/// Copies the entries in order, the leading empty one included, so tests can compare the
		/// whole list with one array.
		/// </summary>
		private static string[] Symbiants(Control loc)
		{
			ComboBox items = Running.Find<ComboBox>(loc, "cbImplantItems");
			string[] names = new string[items.Items.Count];
			for (int i = 0; i < names.Length; i++)
				names[i] = items.Items[i].ToString();
			return names;
		}

		/// <summary>
		/// The add-in is looked up by its page title in Running.Addins; the cast throws if that
		/// add-in is not an IAddinPage.
		/// </summary>
		private static IEffects Buffs(Running program)
		{
			return ((IAddinPage)program.Addins["Implants"]).Buffs;
		}

		[Fact]
		public void Clusters_BuildTheImplant_QLChangesTheirValues_AndTheInfoShowsEffectsAndRequirements()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				// At QL 200 the three grades give different values for this slot: shiny Treatment
				// 72, bright FirstAid 43, faded Rifle 29.
				Cluster(page, "Head", "Treatment", "FirstAid", "Rifle", 200);
				Control head = Location(page, "Head");
				Assert.Equal("Treatment 72", Shown(head, "cbShiny"));
				Assert.Equal("FirstAid 43", Shown(head, "cbBright"));
				Assert.Equal("Rifle 29", Shown(head, "cbFaded"));
				// The buff with ID 124 carries the same 72 as the shiny cluster, showing that
				// cluster values reach the page's buffs.
				Assert.Equal(72, Buffs(program).GetByID(124).Value);

				// OnGotFocus is protected, so it is raised through reflection; it fills the info
				// pane with the slot's effects and requirements.
				Running.Call(head, "OnGotFocus", EventArgs.Empty);
				Assert.Contains("Treatment 72", program.InfoText);
				Assert.Contains("Intelligence == 404", program.InfoText);
				Assert.Contains("Treatment == 951", program.InfoText);
				Assert.DoesNotContain("TitleLevel", program.InfoText);

				// Raising the QL to 250 lifts the shiny value from 72 to 88 and adds a TitleLevel
				// requirement that QL 200 did not have.
				Running.Enter(Running.Find<ItemSelectEx>(head, "selQL"), 250);
				Running.Call(head, "OnGotFocus", EventArgs.Empty);
				Assert.Equal("Treatment 88", Shown(head, "cbShiny"));
				Assert.Contains("Intelligence == 504", program.InfoText);
				Assert.Contains("TitleLevel >= 6", program.InfoText);
			}
		}

		[Fact]
		public void SyncQL_SetsEveryLocation_ProfessionFiltersSymbiants_AndSymbiantViewShowsTheSlotsSymbiants()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				// One entry in selAllQL sets the QL box of every slot; four of them are checked
				// here.
				Running.Enter(Running.Find<ItemSelectEx>(page, "selAllQL"), 100);
				foreach (string location in new string[] { "Head", "Ear", "Waist", "Feet" })
					Assert.Equal("100", Running.Find<ItemSelectEx>(Location(page, location), "selQL").Controls.Find("txtData", true)[0].Text);

				Control head = Location(page, "Head");
				// Index 1 of cbType switches the slot to symbiant items, and the item list fills
				// with the symbiants for that slot.
				Running.Find<ComboBox>(head, "cbType").SelectedIndex = 1;
				Assert.Equal(new string[] { "", "Brain Symbiant, Artillery Unit Aban (100)", "Superior Brain Symbiant, Artillery Unit Aban (200)",
					"Brain Symbiant, Support Unit Aban (100)", "Brain Symbiant, Control Unit Aban (100)" }, Symbiants(head));
				Running.Find<ComboBox>(head, "cbImplantItems").SelectedIndex = 1;
				Assert.NotEqual(0, Buffs(program).Count());
				// Doctor narrows the Head list to one symbiant. The buff count drops to 0, so the
				// symbiant selected earlier is let go when the filter removes it.
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Doctor");
				Assert.Equal(new string[] { "", "Brain Symbiant, Support Unit Aban (100)" }, Symbiants(head));
				Assert.Equal(0, Buffs(program).Count());

				Control leg = Location(page, "Leg");
				Running.Find<ComboBox>(leg, "cbType").SelectedIndex = 1;
				// Under Doctor the Leg slot has only the empty entry; Martial Artist then adds one
				// thigh symbiant, whose buff ID 100 is 20.
				Assert.Equal(new string[] { "" }, Symbiants(leg));
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Martial Artist");
				Assert.Equal(new string[] { "", "Thigh Symbiant, Infantry Unit Aban (100)" }, Symbiants(leg));
				Running.Find<ComboBox>(leg, "cbImplantItems").SelectedIndex = 1;
				Assert.Equal(20, Buffs(program).GetByID(100).Value);
			}
		}

		/// <summary>
		/// Adds each named cluster from the dialog's lstNot list, sets the replace box and starts
		/// the search. A name missing from the list sets SelectedIndex to -1 before btnAdd is
		/// clicked.
		/// </summary>
		private static void Search(Running program, bool replace, params string[] clusters)
		{
			Running.WhenShown<ClusterSeach>(delegate(ClusterSeach form)
			{
				ListBox available = Running.Find<ListBox>(form, "lstNot");
				foreach (string cluster in clusters)
				{
					available.SelectedIndex = available.FindStringExact(cluster);
					Running.Find<Button>(form, "btnAdd").PerformClick();
				}
				form.chkReplace.Checked = replace;
				form.btnSearch.PerformClick();
			});
			// The click blocks until the dialog closes; the answer registered above is what closes
			// it.
			Running.Find<Button>(program.Tab("Implants"), "btnClusterSearch").PerformClick();
		}

		[Fact]
		public void ClusterSearch_FillsEmptyOrReplaces_AndSymbiantPresetsPutThePresetOnAtAQL()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				Cluster(page, "Head", "ComputerLiteracy", null, null, 1);
				// Without replace, the occupied Head shiny socket keeps ComputerLiteracy and the
				// searched clusters go to free sockets: Pistol to LeftWrist shiny, Treatment to
				// Chest bright.
				Search(program, false, "Treatment", "Pistol");
				Assert.Equal("ComputerLiteracy 6", Shown(Location(page, "Head"), "cbShiny"));
				Assert.Equal("Pistol 6", Shown(Location(page, "LeftWrist"), "cbShiny"));
				Assert.Equal("Treatment 4", Shown(Location(page, "Chest"), "cbBright"));
				// With replace, Treatment may take the occupied Head shiny socket.
				Search(program, true, "Treatment");
				Assert.Equal("Treatment 6", Shown(Location(page, "Head"), "cbShiny"));

				Running.WhenShown<FormSymbiantPresets>(delegate(FormSymbiantPresets form)
				{
					form.cbSymbiants.SelectedIndex = form.cbSymbiants.FindStringExact("Artillery Unit Aban");
					// The preset is applied at QL 150. Head and Eye still show their (100) items
					// and only Leg shows a (150) one, and the buff with ID 116 comes to 35.
					Running.Enter(Running.Find<ItemSelectEx>(form, "sel"), 150);
					Running.Find<Button>(form, "btnApply").PerformClick();
					Running.Find<Button>(form, "btnClose").PerformClick();
				});
				Running.Find<Button>(page, "btnSymbiants").PerformClick();
				Assert.Equal("Brain Symbiant, Artillery Unit Aban (100)", Shown(Location(page, "Head"), "cbImplantItems"));
				Assert.Equal("Ocular Symbiant, Artillery Unit Aban (100)", Shown(Location(page, "Eye"), "cbImplantItems"));
				Assert.Equal("Thigh Symbiant, Artillery Unit Aban (150)", Shown(Location(page, "Leg"), "cbImplantItems"));
				Assert.Equal(35, Buffs(program).GetByID(116).Value);
			}
		}

		[Fact]
		public void PrintShoppingList_WritesTheListNamingTheClusters_AndHandsItToTheBrowser()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				Cluster(page, "Head", "Treatment", null, "Rifle", 120);
				Cluster(page, "Feet", "NanoResist", "DodgeRanged", null, 80);
				// Running.Opened catches the address the button hands to the browser, which is
				// expected to be ShoppingList.xml in the temp folder.
				string list = Running.Opened(delegate { Running.Find<Button>(page, "btnShoppingList").PerformClick(); });
				Assert.Equal(Path.Combine(Path.GetTempPath(), "ShoppingList.xml"), list);

				XmlDocument doc = new XmlDocument();
				doc.Load(list);
				XslCompiledTransform render = new XslCompiledTransform();
				// Splitting the xml-stylesheet instruction on double quotes gives text, first
				// value, text, second value, so index 3 is the second quoted value, used as the
				// stylesheet path. XsltSettings(true, false) turns on document() and leaves
				// scripts off, and XmlUrlResolver lets the stylesheet's own references load.
				render.Load(doc.SelectSingleNode("/processing-instruction('xml-stylesheet')").Value.Split('"')[3], new XsltSettings(true, false), new XmlUrlResolver());
				StringWriter html = new StringWriter();
				render.Transform(doc, null, html);
				// Each row gives location, cluster, grade and QL. Eye had no clusters set, so it
				// has no row.
				Assert.Contains("<td>Head</td><td>Treatment</td><td>shiny</td><td>120</td>", html.ToString());
				Assert.Contains("<td>Head</td><td>Rifle</td><td>faded</td><td>120</td>", html.ToString());
				Assert.Contains("<td>Feet</td><td>DodgeRanged</td><td>bright</td><td>80</td>", html.ToString());
				Assert.DoesNotContain("<td>Eye</td>", html.ToString());
			}
		}

		[Fact]
		public void ImplantEffects_ShowInTheSummaryAndTheCharactersStats()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				Cluster(page, "Chest", "MartialArts", "Treatment", null, 300);
				// Tab index 1 holds the summary of all implant effects.
				Running.Find<TabControl>(page, "tabImps").SelectedIndex = 1;
				IEffects summary = PerksPageTests.Shown(page, "effectsSummary1");
				Assert.Equal(105, summary.GetByID(100).Value);
				Assert.Equal(63, summary.GetByID(124).Value);
				// Skill 100 on the character is its base 6 plus the 105 from the implant.
				Assert.Equal(6 + 105, program.Page.SkillEmulator.Character.Skills[100].Value);

				Interface.Skills.Character.ICharacterSkill dodge = program.Page.SkillEmulator.Character.Skills[154];
				int start = dodge.Value;
				Cluster(page, "Feet", null, "DodgeRanged", "DodgeRanged", 150);
				// Bright and faded DodgeRanged on Feet at QL 150 add 33 and 22 to skill 154.
				// Setting every Feet socket back to none returns the skill to its start.
				Assert.Equal(start + 33 + 22, dodge.Value);
				Cluster(page, "Feet", null, null, null, 150);
				Assert.Equal(start, dodge.Value);
				program.Menu("Implants", "Clear").PerformClick();
				// Clear from the menu removes the implant part of skill 100 and leaves the base 6.
				Assert.Equal(6, program.Page.SkillEmulator.Character.Skills[100].Value);
			}
		}

		[Fact]
		public void ImplantsSaveDataThenLoadData_BringsThemBack_AndClearEmptiesEveryLocation()
		{
			XmlDocument saved;
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				Cluster(page, "Ear", "Rifle", "MartialArts", "FirstAid", 150);
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Doctor");
				Control head = Location(page, "Head");
				Running.Find<ComboBox>(head, "cbType").SelectedIndex = 1;
				Running.Find<ComboBox>(head, "cbImplantItems").SelectedIndex = 1;
				Running.Find<ComboBox>(Location(page, "Chest"), "cbType").SelectedIndex = 1;
				// Saves after setting clusters, a profession, a chosen Head symbiant and a Chest
				// slot switched to symbiants with none chosen; the data is then loaded into a
				// second, fresh program.
				saved = ((ISaveData)program.Addins["Implants"]).SaveData();
			}

			using (Running program = new Running())
			{
				TabPage page = program.Tab("Implants");
				((ISaveData)program.Addins["Implants"]).LoadData(saved);
				Assert.Equal("Doctor", Running.Find<ComboBox>(page, "cbProfession").Text);
				Control ear = Location(page, "Ear");
				Assert.Equal("Rifle 55", Shown(ear, "cbShiny"));
				Assert.Equal("MartialArts 33", Shown(ear, "cbBright"));
				Assert.Equal("FirstAid 22", Shown(ear, "cbFaded"));
				Assert.Equal("Brain Symbiant, Support Unit Aban (100)", Shown(Location(page, "Head"), "cbImplantItems"));
				// The Chest slot comes back with no item, because none was chosen before saving.
				Assert.Equal(string.Empty, Shown(Location(page, "Chest"), "cbImplantItems"));
				Assert.Equal(25, Buffs(program).GetByID(124).Value);
				Assert.Equal(15 + 22, Buffs(program).GetByID(123).Value);

				program.Menu("Implants", "Clear").PerformClick();
				Assert.Equal(0, Buffs(program).Count());
				Assert.Equal(string.Empty, Shown(ear, "cbShiny"));
				// After Clear the Head slot's type shows "C" again, though it was switched to
				// symbiants before saving.
				Assert.Equal("C", Running.Find<ComboBox>(Location(page, "Head"), "cbType").Text);
			}
		}
	}
}
