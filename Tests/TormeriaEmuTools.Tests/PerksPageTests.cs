/*
 * Drives the Perks and AI Perks pages through their controls and checks the points label, which
 * perks are listed and ticked, the effects shown and what reaches the character. Helpers read the
 * perk list, select a perk by its value and tick or double-click the option row for a given level,
 * named PerkOption plus that level. The effect summaries keep their values in a private field,
 * which Shown reads through reflection. Other tests also call Shown to read their pages'
 * summaries. Each test uses a fresh program, and the save tests load into a second program whose
 * own ticks must be replaced.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class PerksPageTests
	{
		/// <summary>
		/// Returns each entry's shown text, which includes a "(Gen)" prefix for generic perks and a
		/// taken level such as "Heavy Gunner (3)".
		/// </summary>
		internal static string[] Perks(TabPage page)
		{
			ListBox list = Running.Find<ListBox>(page, "lstPerks");
			string[] names = new string[list.Items.Count];
			for (int i = 0; i < names.Length; i++)
				names[i] = list.Items[i].ToString();
			return names;
		}

		/// <summary>
		/// Matches the entry's Value, not its shown text, so "Toughness" finds the entry listed as
		/// "(Gen) Toughness". No match leaves the selection unchanged, and if several match, the
		/// last one wins.
		/// </summary>
		internal static void Select(TabPage page, string perk)
		{
			ListBox list = Running.Find<ListBox>(page, "lstPerks");
			for (int i = 0; i < list.Items.Count; i++)
				if (((ListItemString)list.Items[i]).Value == perk)
					list.SelectedIndex = i;
		}

		/// <summary>
		/// The level is appended to the name, so level 3 finds "PerkOption3".
		/// </summary>
		internal static Control Option(TabPage page, int level)
		{
			return Running.Find<Control>(page, "PerkOption" + level);
		}

		/// <summary>
		/// OnClick is raised through reflection, so the option's own click handling runs. In these
		/// tests, ticking level 3 also ticks levels 1 and 2, and ticking a taken level again takes
		/// it off.
		/// </summary>
		internal static void Tick(TabPage page, int level)
		{
			Running.Call(Running.Find<CheckBox>(Option(page, level), "checkBox1"), "OnClick", EventArgs.Empty);
		}

		/// <summary>
		/// In these tests, double-clicking a level's text sets the perk to exactly that level,
		/// ticking or unticking the levels around it.
		/// </summary>
		internal static void DoubleClickText(TabPage page, int level)
		{
			Running.Call(Running.Find<Label>(Option(page, level), "lblText"), "OnDoubleClick", EventArgs.Empty);
		}

		internal static bool Ticked(TabPage page, int level)
		{
			return Running.Find<CheckBox>(Option(page, level), "checkBox1").Checked;
		}

		/// <summary>
		/// The summary's first child control holds the shown effects in a field named "effects";
		/// Running.Field finds it even when a base class declares it.
		/// </summary>
		internal static IEffects Shown(TabPage page, string summary)
		{
			return (IEffects)Running.Field(Running.Find<Control>(page, summary).Controls[0], "effects");
		}

		[Fact]
		public void Perks_ProfessionListsItsPerks_LevelSetsPoints_TickingTakesLevelsAndShowsEffects()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Perks");
				// With no profession chosen yet, the page offers one point at the starting level.
				Assert.Equal("Perk Points 0/1", Running.Find<Label>(page, "lblPoints").Text);
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Soldier");
				Assert.Equal(new string[] { "Heavy Gunner", "Sure Shot", "(Gen) Nano Focus", "(Gen) Quick Feet", "(Gen) Toughness" }, Perks(page));

				// Level 30 raises the total to 3 points.
				Running.Enter(Running.Find<ItemSelectEx>(page, "selLevel"), 30);
				Assert.Equal("Perk Points 0/3", Running.Find<Label>(page, "lblPoints").Text);

				Select(page, "Heavy Gunner");
				// At this level Heavy Gunner can go to level 3 but not to 4.
				Assert.True(Option(page, 3).Enabled);
				Assert.False(Option(page, 4).Enabled);
				Tick(page, 3);
				// Ticking level 3 takes levels 1 to 3 and spends all 3 points. The list entry
				// shows the taken level and the summary shows the perk's effects.
				Assert.True(Ticked(page, 1) && Ticked(page, 2) && Ticked(page, 3));
				Assert.Equal("Perk Points 3/3", Running.Find<Label>(page, "lblPoints").Text);
				Assert.Equal("Heavy Gunner (3)", Running.Find<ListBox>(page, "lstPerks").Items[0].ToString());
				Assert.Equal(30, Shown(page, "effectsSummary1").GetByID(116).Value);
				Assert.Equal(15, Shown(page, "effectsSummary1").GetByID(113).Value);

				// Double-clicking level 2 keeps only level 1, so 1 of 3 points is used.
				DoubleClickText(page, 2);
				Assert.True(Ticked(page, 1));
				Assert.False(Ticked(page, 2) || Ticked(page, 3));
				Assert.Equal("Perk Points 1/3", Running.Find<Label>(page, "lblPoints").Text);

				Select(page, "Toughness");
				// Taking Toughness to level 2 adds 2 points to the 1 still on Heavy Gunner, 3/3 in
				// all. The second summary tab then combines both perks.
				DoubleClickText(page, 2);
				Assert.Equal("Perk Points 3/3", Running.Find<Label>(page, "lblPoints").Text);
				Running.Find<TabControl>(page, "tabSetup").SelectedIndex = 1;
				IEffects summary = Shown(page, "effectsSummary2");
				Assert.Equal(10, summary.GetByID(116).Value);
				Assert.Equal(10, summary.GetByID(152).Value);
				Assert.Equal(40, summary.GetByID(1).Value);

				// Clear keeps the Soldier list but drops the "(n)" taken levels from the entry
				// names.
				program.Menu("Perks", "Clear").PerformClick();
				Assert.Equal(new string[] { "Heavy Gunner", "Sure Shot", "(Gen) Nano Focus", "(Gen) Quick Feet", "(Gen) Toughness" }, Perks(page));
			}
		}

		[Fact]
		public void TakenPerks_ReachTheCharactersSkillsAndTotalStats()
		{
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Perks");
				Select(page, "Toughness");
				Tick(page, 1);
				program.Tab("Character");
				// Life is read on the Character tab: 73 with Toughness level 1 taken, 38 once it
				// is ticked off again. The total summary's ID 152 is 11.
				Assert.Equal("Life: 73", program.Text("lblLife"));
				IEffects total = (IEffects)Running.Field(program.Find<Control>("effectsSummary1").Controls[0], "effects");
				Assert.Equal(11, total.GetByID(152).Value);

				Tick(page, 1);
				Assert.Equal("Life: 38", program.Text("lblLife"));
			}
		}

		[Fact]
		public void WithFilterCharSettings_ThePerksPagesFollowTheCharactersProfessionLevelAndBreed()
		{
			using (Running program = new Running())
			{
				// Profession, breed and level are set on the character's own controls, not on the
				// perk pages.
				Running.Choose(program.Find<ComboBox>("cbProfessions"), "Doctor");
				Running.Choose(program.Find<ComboBox>("cbBreeds"), "Atrox");
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 20);

				TabPage perks = program.Tab("Perks");
				Assert.Equal("Doctor", Running.Find<ComboBox>(perks, "cbProfession").Text);
				// Level 20 gives 2 perk points, and the Doctor list has Healing Hands second.
				Assert.Equal("Perk Points 0/2", Running.Find<Label>(perks, "lblPoints").Text);
				Assert.Equal("Healing Hands", Perks(perks)[1]);

				TabPage ai = program.Tab("AI Perks");
				Assert.Equal("Doctor", Running.Find<ComboBox>(ai, "cbProfession").Text);
				Assert.Equal("20", Running.Find<ItemSelectEx>(ai, "selLevel").Controls.Find("txtData", true)[0].Text);
			}
		}

		[Fact]
		public void ChangingTheCharactersProfession_LetsGoOfThePerksItDrops_OnBothPages()
		{
			using (Running program = new Running())
			{
				// Level 120 is set first so that Heavy Gunner can reach level 3; the AI level of 5
				// lets Alien Weaponry reach level 3.
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 120);
				Interface.Skills.Character.ICharacterSkill assaultRifle = program.Page.SkillEmulator.Character.Skills[116];
				int start = assaultRifle.Value;
				TabPage perks = program.Tab("Perks");
				Running.Choose(Running.Find<ComboBox>(perks, "cbProfession"), "Soldier");
				Select(perks, "Heavy Gunner");
				Tick(perks, 3);
				TabPage ai = program.Tab("AI Perks");
				Running.Enter(Running.Find<ItemSelectEx>(ai, "selAILevel"), 5);
				Select(ai, "Alien Weaponry");
				Tick(ai, 3);
				// Both pages together raise skill 116 by 75.
				Assert.Equal(start + 75, assaultRifle.Value);

				// Changing the character's profession to one without these perks leaves both pages
				// with no points spent and returns skill 116 to its start.
				Running.Choose(program.Find<ComboBox>("cbProfessions"), "Martial Artist");
				Assert.StartsWith("Perk Points 0/", Running.Find<Label>(perks, "lblPoints").Text);
				Assert.Equal("Perk Points 0/5", Running.Find<Label>(ai, "lblPoints").Text);
				Assert.Equal(start, assaultRifle.Value);
			}
		}

		[Fact]
		public void PerksSaveDataThenLoadData_BringsThePerksBack_AndClearEmptiesThem()
		{
			XmlDocument saved;
			using (Running program = new Running())
			{
				TabPage page = program.Tab("Perks");
				Running.Choose(Running.Find<ComboBox>(page, "cbProfession"), "Martial Artist");
				Running.Enter(Running.Find<ItemSelectEx>(page, "selLevel"), 40);
				Select(page, "Iron Fist");
				Tick(page, 2);
				// Two Iron Fist levels plus one Nano Focus level spend 3 of the 4 points that
				// level 40 gives.
				Select(page, "Nano Focus");
				Tick(page, 1);
				saved = ((ISaveData)program.Addins["Perks"]).SaveData();
			}

			using (Running program = new Running())
			{
				TabPage page = program.Tab("Perks");
				Select(page, "Toughness");
				// Toughness is ticked before loading so the test can see that LoadData replaces
				// the taken perks rather than adding to them; ID 152 is absent afterwards.
				Tick(page, 1);
				((ISaveData)program.Addins["Perks"]).LoadData(saved);
				Assert.Equal("Martial Artist", Running.Find<ComboBox>(page, "cbProfession").Text);
				Assert.Equal("Perk Points 3/4", Running.Find<Label>(page, "lblPoints").Text);
				Assert.Equal(20, ((IAddinPage)program.Addins["Perks"]).Buffs.GetByID(100).Value);
				Assert.Equal(20, ((IAddinPage)program.Addins["Perks"]).Buffs.GetByID(221).Value);
				Assert.Null(((IAddinPage)program.Addins["Perks"]).Buffs.GetByID(152));

				program.Menu("Perks", "Clear").PerformClick();
				// Clear sets the points to 0/0 and removes every buff, and Life returns to the 38
				// it shows with no perks.
				Assert.Equal("Perk Points 0/0", Running.Find<Label>(page, "lblPoints").Text);
				Assert.Equal(0, ((IAddinPage)program.Addins["Perks"]).Buffs.Count());
				Assert.Equal("Life: 38", program.Text("lblLife"));
			}
		}
	
		[Fact]
		public void AIPerks_BreedFiltersThePerks_AILevelSetsPoints_AndSaveLoadClearWork()
		{
			XmlDocument saved;
			using (Running program = new Running())
			{
				TabPage page = program.Tab("AI Perks");
				Assert.Equal("Perk Points 0/0", Running.Find<Label>(page, "lblPoints").Text);
				// Breed changes the third generic perk: Versatility by default, Brute Force for
				// Atrox, and none for General Breed.
				Assert.Equal(new string[] { "Alien Weaponry", "(Gen) Alien Technology", "(Gen) Versatility" }, Perks(page));
				Running.Choose(Running.Find<ComboBox>(page, "cbBreed"), "Atrox");
				Assert.Equal(new string[] { "Alien Weaponry", "(Gen) Alien Technology", "(Gen) Brute Force" }, Perks(page));
				Running.Choose(Running.Find<ComboBox>(page, "cbBreed"), "General Breed");
				Assert.Equal(new string[] { "Alien Weaponry", "(Gen) Alien Technology" }, Perks(page));

				Running.Enter(Running.Find<ItemSelectEx>(page, "selLevel"), 120);
				// Both the level and the AI level are set, and the AI level of 5 gives 5 points.
				Running.Enter(Running.Find<ItemSelectEx>(page, "selAILevel"), 5);
				Assert.Equal("Perk Points 0/5", Running.Find<Label>(page, "lblPoints").Text);
				Select(page, "Alien Weaponry");
				Assert.True(Option(page, 3).Enabled);
				Assert.False(Option(page, 4).Enabled);
				// Double-clicking level 3's text takes all three levels, 3 of the 5 points. Life
				// stays at 38.
				DoubleClickText(page, 3);
				Assert.Equal("Perk Points 3/5", Running.Find<Label>(page, "lblPoints").Text);
				Assert.Equal(45, Shown(page, "effectsSummary1").GetByID(116).Value);
				Assert.Equal("Life: 38", program.Text("lblLife"));
				saved = ((ISaveData)program.Addins["AI Perks"]).SaveData();
			}

			using (Running program = new Running())
			{
				TabPage page = program.Tab("AI Perks");
				Running.Enter(Running.Find<ItemSelectEx>(page, "selLevel"), 120);
				Running.Enter(Running.Find<ItemSelectEx>(page, "selAILevel"), 5);
				Select(page, "Alien Technology");
				// Alien Technology is taken before loading; afterwards its buff ID 161 is gone and
				// only the saved Alien Weaponry levels remain.
				Tick(page, 1);
				((ISaveData)program.Addins["AI Perks"]).LoadData(saved);
				Assert.Null(((IAddinPage)program.Addins["AI Perks"]).Buffs.GetByID(161));
				Assert.Equal(45, ((IAddinPage)program.Addins["AI Perks"]).Buffs.GetByID(116).Value);
				Assert.Equal("Alien Weaponry (3)", Running.Find<ListBox>(page, "lstPerks").Items[0].ToString());

				program.Menu("AI Perks", "Clear").PerformClick();
				Assert.Equal(0, ((IAddinPage)program.Addins["AI Perks"]).Buffs.Count());
				Assert.False(Ticked(page, 1));
				// After Clear the first entry loses its "(3)" and the first option is no longer
				// ticked.
				Assert.Equal("Alien Weaponry", Running.Find<ListBox>(page, "lstPerks").Items[0].ToString());
			}
		}
	}
}
