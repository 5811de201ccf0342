/*
 * Checks the character's cap and IP rules at different levels, and the data loader that builds
 * named item lookups. Max reads a selector's private m_Data as an IDataManipulator and returns its
 * GetMax string, which every cap assertion compares against. CharacterRulesTests changes the level
 * and ability values and watches caps and IP follow. DataLoaderTests asks the page's loader for
 * lookups by name and loads item files from a temp folder.
 */
using System;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Skills.Character;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class CharacterRulesTests
	{
		private static string Max(ItemSelectEx selector)
		{
			// GetMax returns a string, so the assertions compare against text such as "406".
			return ((IDataManipulator)Running.Field(selector, "m_Data")).GetMax();
		}

		[Fact]
		public void AbilityCap_GrowsPerLevelUpTo200_ThenPerLevelUpToThePost200Cap()
		{
			using (Running program = new Running())
			{
				ItemSelectEx strength = program.Find<ItemSelectEx>("selStrength");
				// At level 200 the strength cap is 406. Ten more levels add 20 each time, giving
				// 426 at 210 and 446 at 220.
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 200);
				Assert.Equal("406", Max(strength));
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 210);
				Assert.Equal("426", Max(strength));
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 220);
				Assert.Equal("446", Max(strength));
			}
		}

		[Fact]
		public void SkillCap_IsTheLowestOfTitleLevelAndAbilityCaps()
		{
			using (Running program = new Running())
			{
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 15);
				ListBox categories = program.Find<ListBox>("lstSkillList");
				categories.SelectedIndex = categories.FindStringExact("Ranged");
				ItemSelectEx pistol = (ItemSelectEx)program.Find<Panel>("panSkills").Controls.Find("itemSelectInnerPane1", true)[0].Controls[0];
				Assert.Equal("Pistol", pistol.SkillName);
				// At level 15 with abilities at their base, Pistol and BiologicalMetamorphosis are
				// both capped at 12.
				Assert.Equal("12", Max(pistol));
				categories.SelectedIndex = categories.FindStringExact("Nanos & Aiding");
				Assert.Equal("12", Max(CharacterPageTests.Selector(program, "BiologicalMetamorphosis")));
				categories.SelectedIndex = categories.FindStringExact("Ranged");

				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				// Raising the abilities lifts the Pistol cap from 12 to 79, so at base abilities
				// the ability cap was the one holding it down.
				Assert.Equal("79", Max(pistol));

				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 49);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				Assert.Equal("210", Max(pistol));

				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 205);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				Assert.Equal("633", Max(pistol));
			}
		}

		[Fact]
		public void LoweringTheLevel_GivesBackIpThatIsNoLongerThere()
		{
			using (Running program = new Running())
			{
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 15);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				ICharacter character = program.Page.SkillEmulator.Character;
				// Maxing abilities at level 15 spends more than the 1500 IP a level-1 character
				// has.
				Assert.True(character.IPUsed > 1500);

				// Dropping to level 1 must bring IPUsed back within IPAvailable and leave strength
				// at 8, the level-1 cap.
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 1);
				Assert.True(character.IPUsed <= character.IPAvailable);
				Assert.Equal(8, program.Value("selStrength"));
			}
		}

		[Fact]
		public void LoweringTheLevel_BringsASkillDownToItsNewCap_AndItsIpWithIt()
		{
			using (Running program = new Running())
			{
				Running.Choose(program.Find<ComboBox>("cbBreeds"), "Nanomage");
				Running.Choose(program.Find<ComboBox>("cbProfessions"), "Doctor");
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 19);
				Running.Enter(program.Find<ItemSelectEx>("selIntelligence"), 500);
				ListBox categories = program.Find<ListBox>("lstSkillList");
				categories.SelectedIndex = categories.FindStringExact("Trade & Repair");
				ItemSelectEx computer = CharacterPageTests.Selector(program, "ComputerLiteracy");
				// Entering 999 is clamped to the current cap, 140, at level 19 with intelligence
				// raised.
				Running.Enter(computer, 999);
				Assert.Equal("140", computer.Controls.Find("txtData", true)[0].Text);

				// At level 11, intelligence falls to 39 and the skill falls to its new cap of 69.
				// A press right at the cap changes nothing, so the IP label stays the same.
				Running.Enter(program.Find<ItemSelectEx>("selLevel"), 11);
				Assert.Equal(39, program.Value("selIntelligence"));
				Assert.Equal("69", Max(computer));
				Assert.Equal("69", computer.Controls.Find("txtData", true)[0].Text);
				string ip = program.Text("lblIP");
				Running.Press(computer, "btnRight", 1);
				Assert.Equal(ip, program.Text("lblIP"));
			}
		}
	}

	public class DataLoaderTests
	{
		[Fact]
		public void DataLoader_MakesANamedLookupFromTheProgramsFolder_OverItsDataDirectory()
		{
			using (Running program = new Running())
			{
				// The loader builds a new lookup on every indexer call, so two reads are not the
				// same object. An unknown name gives null from the indexer and false from
				// Contains.
				Interface.Addin.IDataLoader loader = program.Page.SkillEmulator.DataLoader;
				Assert.True(loader.Contains("Perks"));
				Interface.Data.IDataItemLookup perks = loader["Perks"];
				Assert.Equal("Toughness", perks.FindItem("Toughness").Name);
				Assert.NotSame(perks, loader["Perks"]);
				Assert.False(loader.Contains("Other"));
				Assert.Null(loader["Other"]);
			}
		}

		[Fact]
		public void Lookups_PreloadEveryItemOfTheirFile_AndFindThemAfterwards()
		{
			// Each file holds three items written with no whitespace between elements, so all
			// three must still come back.
			string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
			System.IO.Directory.CreateDirectory(folder);
			using (Running program = new Running())
			{
				try
				{
					// Items written with no space between them.
					System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "items.xml"), "<items><i n=\"A\"><q ql=\"1\"/></i><i n=\"B\"><q ql=\"1\"/></i><i n=\"C\"><q ql=\"1\"/></i></items>");
					string cluster = "<cluster name=\"{0}\" buff=\"124\"><x location=\"Head\" type=\"Shiny\"><q level=\"1\" value=\"6\"/></x></cluster>";
					System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "clusters.xml"), "<clusters>" + string.Format(cluster, "A") + string.Format(cluster, "B") + string.Format(cluster, "C") + "</clusters>");
					Interface.Addin.IDataLoader loader = program.Page.SkillEmulator.DataLoader;
					foreach (string name in new string[] { "Armor", "Clusters" })
					{
						Interface.Data.IDataItemLookup lookup = loader[name];
						// Initialise points the lookup at the temp folder before PreLoadFile reads
						// that folder's file.
						lookup.Initialise(folder);
						lookup.PreLoadFile();
						Assert.Equal(3, lookup.DataItems.Count());
					}

					Interface.Data.IDataItemLookup nanos = loader["Nanos"];
					// For Nanos, IndexItems.LoadAll runs before PreLoadFile, and items are then
					// found by their numeric id given as a string.
					nanos.IndexItems.LoadAll();
					nanos.PreLoadFile();
					Assert.Equal("Improved Strength", nanos.FindItem("260001").Name);
				}
				finally
				{
					// Removes the temp folder even when an assert fails.
					System.IO.Directory.Delete(folder, true);
				}
			}
		}
	}
}
