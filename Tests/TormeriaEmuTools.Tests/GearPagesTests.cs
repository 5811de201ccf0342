/*
 * Tests the Utilities and Armor add-in pages, which both lay out ArmorItem slots in an ArmorView.
 * Slot finds a slot by its name, Choose sets an item and QL through the slot's controls, and
 * Chosen reports "Name QL" or null. Search and SearchFor answer the detailed, weapon and text
 * search dialogs, registered before the button that opens them. The tests check effects,
 * requirements and the profession filter, presets, search-and-replace rules, save, load and clear,
 * and the address handed to the browser for the focused item.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using Tormeria.EmuTools.Armor;
using Tormeria.EmuTools.Equipment;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	/// <summary>The Utilities and Armor pages, which share ArmorView and ArmorItem.</summary>
	public class GearPagesTests
	{
		/// <summary>
		/// Returns null when no ArmorItem in the view has that slot name.
		/// </summary>
		private static ArmorItem Slot(TabPage page, string slot)
		{
			foreach (ArmorItem item in Running.Find<ArmorView>(page, "ArmorView").ArmorItems)
				if (item.Slot == slot)
					return item;
			return null;
		}

		/// <summary>Whether the slot still lays its controls out, once the page has put an item in it.</summary>
		private static bool LaysOut(TabPage page, string slot)
		{
			// Attaches a Layout handler and forces a layout; true means the slot raised Layout.
			// The handler stays attached afterwards.
			bool laidOut = false;
			Slot(page, slot).Layout += delegate { laidOut = true; };
			Slot(page, slot).PerformLayout();
			return laidOut;
		}

		private static string[] Choices(ArmorItem item)
		{
			ComboBox items = Running.Find<ComboBox>(item, "cbItems");
			string[] names = new string[items.Items.Count];
			for (int i = 0; i < names.Length; i++)
				names[i] = items.Items[i].ToString();
			return names;
		}

		/// <summary>
		/// Sets the item by its combo text first, then the QL on that item.
		/// </summary>
		private static void Choose(ArmorItem item, string name, int ql)
		{
			Running.Choose(Running.Find<ComboBox>(item, "cbItems"), name);
			Running.Enter(Running.Find<ItemSelectEx>(item, "selQL"), ql);
		}

		private static string Chosen(TabPage page, string slot)
		{
			ArmorItem item = Slot(page, slot);
			// Null when the slot holds no item; otherwise, for example, "Targeting HUD 100".
			return item.SelectedItem == null ? null : item.SelectedItem.Name + " " + item.SelectedQL.QL;
		}

		private static void Search(DetailedSearchForm form, string name, string effect, string slot, string item, int ql)
		{
			form.txtName.Text = name;
			// The effect argument is split on spaces: the first word picks the effect and the
			// second is the amount, for example "Sense 5".
			if (effect != null)
			{
				Running.Choose(form.cbEffect, effect.Split(' ')[0]);
				form.txtEffect.Text = effect.Split(' ')[1];
			}
			form.btnSearch.PerformClick();
			form.lstItems.SelectedIndex = form.lstItems.FindStringExact(item);
			Running.Enter(form.selQL, ql);
			// With no slot given, the item goes where the form places it by default.
			if (slot != null)
				Running.Choose(form.cbSlot, slot);
			form.btnApply.PerformClick();
			form.btnClose.PerformClick();
		}

		[Fact]
		public void Utilities_ItemAndQLPerSlot_ShowEffectsAndRequirements_FilterByProfession_AndReachTheCharacter()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Utilities");
				ArmorItem hud = Slot(page, "HUD1");
				Assert.Contains("Medical Scanner HUD", Choices(hud));
				Choose(hud, "Targeting HUD", 100);
				Assert.Equal("Targeting HUD 100", Chosen(page, "HUD1"));
				// At QL 100 the HUD gives effect 116 a value of 8.
				Assert.Equal(8, hud.SelectedQL.Effects.GetByID(116).Value);

				Running.Call(hud, "OnGotFocus", EventArgs.Empty);
				// Focus fills the info pane with a "name,slot" line, then the item's effects and
				// requirements.
				Assert.StartsWith("Targeting HUD,HUD1\n", program.InfoText);
				Assert.Contains("AssaultRifle 8", program.InfoText);
				Assert.Contains("ComputerLiteracy >= ", program.InfoText);
				Running.Call(hud, "OnLostFocus", EventArgs.Empty);
				Assert.Equal(string.Empty, program.InfoText);

				// Filtering by Soldier removes Medical Scanner HUD from the choices but keeps the
				// item already chosen; switching to Doctor brings it back.
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Soldier");
				Assert.DoesNotContain("Medical Scanner HUD", Choices(hud));
				Assert.Equal("Targeting HUD 100", Chosen(page, "HUD1"));
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Doctor");
				Assert.Contains("Medical Scanner HUD", Choices(hud));

				Choose(Slot(page, "UTIL1"), "First Aid Kit", 200);
				Running.Find<TabControl>(page, "tabArmor").SelectedIndex = 1;
				IEffects summary = PerksPageTests.Shown(page, "effectsSummary1");
				Assert.Equal(8, summary.GetByID(116).Value);
				Assert.Equal(25, summary.GetByID(123).Value);
				// The summary on tab 1 shows both items' effects, and the character's skill 116 is
				// its base 6 plus the HUD's 8.
				Assert.Equal(6 + 8, program.Page.SkillEmulator.Character.Skills[116].Value);
			}
		}

		[Fact]
		public void Utilities_DetailedAndWeaponSearch_FindItemsAndApplyThemToTheirSlots()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Utilities");
				string[] found = null;
				Running.WhenShown<DetailedSearchForm>(delegate(DetailedSearchForm form)
				{
					Running.Choose(form.cbEffect, "Treatment");
					form.txtEffect.Text = "10";
					form.btnSearch.PerformClick();
					found = new string[form.lstItems.Items.Count];
					form.lstItems.Items.CopyTo(found, 0);
					form.cbEffect.SelectedIndex = 0;
					Search(form, "NCU", null, "NCU3", "NCU Memory Module", 100);
				});
				Running.Find<Button>(page, "btnDetailed").PerformClick();
				// Only Medical Scanner HUD matches Treatment with 10.
				Assert.Equal(new string[] { "Medical Scanner HUD" }, found);
				Assert.Equal("NCU Memory Module 100", Chosen(page, "NCU3"));

				Running.WhenShown<WeaponSearchForm>(delegate(WeaponSearchForm form)
				{
					// The weapon search offers three slots; with none chosen, the Hunting Rifle
					// lands in RightWeapon and adds 3 to effect 113.
					Assert.Equal(3, form.cbSlot.Items.Count);
					Search(form, "Rifle", null, null, "Hunting Rifle", 50);
				});
				Running.Find<Button>(page, "btnWeaponSearch").PerformClick();
				Assert.Equal("Hunting Rifle 50", Chosen(page, "RightWeapon"));
				Assert.Equal(3, ((IAddinPage)program.Addins["Utilities"]).Buffs.GetByID(113).Value);
				Assert.True(LaysOut(page, "NCU3"));
				Assert.True(LaysOut(page, "RightWeapon"));
			}
		}

		[Fact]
		public void Armor_PresetsFillTheBodySlots_ByRKSLAndTier()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Armor");
				// The Armor page hides the weapon search button that Utilities shows.
				Assert.False(Running.Find<Button>(page, "btnWeaponSearch").Visible);
				Running.WhenShown<FormPreset>(delegate(FormPreset form)
				{
					form.cbRK.SelectedIndex = 1;
					form.btnApplyRK.PerformClick();
				});
				Running.Find<Button>(page, "btnPresets").PerformClick();
				// The RK preset at index 1 fills body slots with Carbonum pieces at QL 1 and
				// leaves Neck empty.
				Assert.Equal("Carbonum Armor Helmet 1", Chosen(page, "Head"));
				Assert.Equal("Carbonum Armor Sleeves 1", Chosen(page, "LeftArm"));
				Assert.Null(Chosen(page, "Neck"));

				Running.WhenShown<FormPreset>(delegate(FormPreset form)
				{
					form.cbSL.SelectedIndex = 2;
					form.btnApplySL.PerformClick();
				});
				Running.Find<Button>(page, "btnPresets").PerformClick();
				Assert.Equal("Hood of Azure Reveries 1", Chosen(page, "Head"));
				Assert.Equal("Mantle of Azure Reveries 1", Chosen(page, "Back"));

				Running.WhenShown<FormPreset>(delegate(FormPreset form)
				{
					form.cbTier.SelectedIndex = 1;
					form.cbProfession.SelectedIndex = form.cbProfession.FindStringExact("Doctor");
					form.btnApplyTier.PerformClick();
				});
				Running.Find<Button>(page, "btnPresets").PerformClick();
				// Applying a tier preset with a profession also sets the page's own profession box
				// to that profession.
				Assert.Equal("Doctor", Running.Find<ComboBox>(page, "cbProfession").Text);
				Assert.Equal("Tier 1 Doctor Helmet 1", Chosen(page, "Head"));
				Assert.Equal("Tier 1 Doctor Legwear 1", Chosen(page, "Legs"));
				Assert.True(LaysOut(page, "Head"));
			}
		}

		[Fact]
		public void Armor_SearchContainsStartsOrEndsWith_FillsEmptySlotsOrReplaces_AndDetailedSearchApplies()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Armor");
				Choose(Slot(page, "Feet"), "Spirit Tech Boots", 50);
				Choose(Slot(page, "RightFinger"), "Ring of Strength", 50);

				// "Ring" with operator 0 and no replace keeps the filled RightFinger and fills the
				// empty LeftFinger with Ring of Healing at QL 1.
				SearchFor(page, "Ring", 0, false);
				Assert.Equal("Ring of Strength 50", Chosen(page, "RightFinger"));
				Assert.Equal("Ring of Healing 1", Chosen(page, "LeftFinger"));

				SearchFor(page, "Boots", 2, false);
				Assert.Equal("Spirit Tech Boots 50", Chosen(page, "Feet"));
				// With replace, Feet takes Carbonum Armor Boots and keeps the QL of 50 already set
				// on the slot.
				SearchFor(page, "Boots", 2, true);
				Assert.Equal("Carbonum Armor Boots 50", Chosen(page, "Feet"));

				// Operator 1 with replace puts the body armor in Chest and leaves RightFinger
				// untouched, since the search text does not match it.
				SearchFor(page, "Combined", 1, true);
				Assert.Equal("Combined Commando's Body Armor 1", Chosen(page, "Chest"));
				Assert.Equal("Ring of Strength 50", Chosen(page, "RightFinger"));

				Running.WhenShown<DetailedSearchForm>(delegate(DetailedSearchForm form)
				{
					// An empty name with Sense 5 finds the amulet, which goes to Neck because no
					// slot is given.
					Search(form, "", "Sense 5", null, "Amulet of Focus", 120);
				});
				Running.Find<Button>(page, "btnDetailed").PerformClick();
				Assert.Equal("Amulet of Focus 120", Chosen(page, "Neck"));
				Assert.True(LaysOut(page, "Neck"));
			}
		}

		private static void SearchFor(TabPage page, string text, int how, bool replace)
		{
			// Registers the handler before the page's btnSearch opens the form; cbOperator is set
			// by index.
			Running.WhenShown<SearchForm>(delegate(SearchForm form)
			{
				form.txtSearchFor.Text = text;
				form.cbOperator.SelectedIndex = how;
				form.chkReplace.Checked = replace;
				form.btnOK.PerformClick();
			});
			Running.Find<Button>(page, "btnSearch").PerformClick();
		}

		[Fact]
		public void GearPages_SaveDataThenLoadData_BringTheSlotsBack_AndClearEmptiesThem()
		{
			XmlDocument armor, utilities;
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Armor");
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Soldier");
				Choose(Slot(page, "Head"), "Tier 1 Soldier Helmet", 150);
				Choose(Slot(page, "LeftWrist"), "Bracer of Sense", 20);
				// Each add-in saves separately, and each save is loaded into its own add-in in a
				// fresh program.
				armor = ((ISaveData)program.Addins["Armor"]).SaveData();
				page = program.Tab("Utilities");
				Choose(Slot(page, "BELT"), "Deck Belt", 200);
				Running.WhenShown<WeaponSearchForm>(delegate(WeaponSearchForm form)
				{
					Search(form, "Pistol", null, "LeftWeapon", "Sidearm Pistol", 10);
				});
				Running.Find<Button>(page, "btnWeaponSearch").PerformClick();
				utilities = ((ISaveData)program.Addins["Utilities"]).SaveData();
			}

			using (Running program = new Running())
			{
				((ISaveData)program.Addins["Armor"]).LoadData(armor);
				((ISaveData)program.Addins["Utilities"]).LoadData(utilities);
				TabPage page = program.Tab("Armor");
				// The saved profession comes back along with the chosen items.
				Assert.Equal("Soldier", Running.Find<ComboBox>(page, "cbProfession").Text);
				Assert.Equal("Tier 1 Soldier Helmet 150", Chosen(page, "Head"));
				Assert.Equal("Bracer of Sense 20", Chosen(page, "LeftWrist"));
				page = program.Tab("Utilities");
				Assert.Equal("Deck Belt 200", Chosen(page, "BELT"));
				Assert.Equal("Sidearm Pistol 10", Chosen(page, "LeftWeapon"));

				// Clear on each add-in empties its slots, and the Armor add-in then reports no
				// buffs.
				program.Menu("Armor", "Clear").PerformClick();
				program.Menu("Utilities", "Clear").PerformClick();
				Assert.Equal(0, ((IAddinPage)program.Addins["Armor"]).Buffs.Count());
				Assert.Null(Chosen(program.Tab("Armor"), "Head"));
				Assert.Null(Chosen(page, "BELT"));
				Assert.Null(Chosen(page, "LeftWeapon"));
			}
		}

		[Fact]
		public void ViewItemWithAODB_HandsTheFocusedItemsAddressToTheBrowser()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Armor");
				Choose(Slot(page, "Head"), "Carbonum Armor Helmet", 120);
				// Focus makes Head the current item for the View menu.
				Running.Call(Slot(page, "Head"), "OnGotFocus", EventArgs.Empty);
				// Running.Opened runs the menu click and returns the address handed to the
				// browser; it carries the item's low and high ids and the chosen QL of 120.
				string address = Running.Opened(delegate { program.Menu("Armor", "View", "Item with AODB").PerformClick(); });
				Assert.Equal("http://www.aodb.info/showitem.asp?LowID=250001&HiID=250002&QL=120", address);
			}
		}
	}
}
