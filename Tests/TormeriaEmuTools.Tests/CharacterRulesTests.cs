using System;
using System.IO;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Skills.Character;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class CharacterRulesTests
	{
		private static void SetLevel(Running program, int level)
		{
			Control text = program.Find<ItemSelectEx>("selLevel").Controls.Find("txtData", true)[0];
			text.Text = level.ToString();
			Running.Call(text, "OnLeave", EventArgs.Empty);
		}

		private static string Max(ItemSelectEx selector)
		{
			return ((IDataManipulator)Running.Field(selector, "m_Data")).GetMax();
		}

		[Fact]
		public void AbilityCap_GrowsPerLevelUpTo200_ThenPerLevelUpToThePost200Cap()
		{
			using (Running program = new Running())
			{
				ItemSelectEx strength = program.Find<ItemSelectEx>("selStrength");
				SetLevel(program, 200);
				Assert.Equal("406", Max(strength));
				SetLevel(program, 210);
				Assert.Equal("426", Max(strength));
				SetLevel(program, 220);
				Assert.Equal("446", Max(strength));
			}
		}

		[Fact]
		public void SkillCap_IsTheLowestOfTitleLevelAndAbilityCaps()
		{
			using (Running program = new Running())
			{
				SetLevel(program, 15);
				ListBox categories = program.Find<ListBox>("lstSkillList");
				categories.SelectedIndex = categories.FindStringExact("Ranged");
				ItemSelectEx pistol = (ItemSelectEx)program.Find<Panel>("panSkills").Controls.Find("itemSelectInnerPane1", true)[0].Controls[0];
				Assert.Equal("Pistol", pistol.SkillName);
				Assert.Equal("12", Max(pistol));

				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				Assert.Equal("79", Max(pistol));

				SetLevel(program, 49);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				Assert.Equal("210", Max(pistol));

				SetLevel(program, 205);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				Assert.Equal("633", Max(pistol));
			}
		}

		[Fact]
		public void LoweringTheLevel_GivesBackIpThatIsNoLongerThere()
		{
			using (Running program = new Running())
			{
				SetLevel(program, 15);
				program.Menu("Character", "Character", "Max Abilities").PerformClick();
				ICharacter character = program.Page.SkillEmulator.Character;
				Assert.True(character.IPUsed > 1500);

				SetLevel(program, 1);
				Assert.True(character.IPUsed <= character.IPAvailable);
				Assert.Equal(8, program.Value("selStrength"));
			}
		}
	}

	public class DataLoaderTests
	{
		public class Lookup : Interface.Data.IDataItemLookup
		{
			public string Directory;
			public void Initialise(string dataDirectory) { Directory = dataDirectory; }
		}

		[Fact]
		public void DataLoader_MakesANamedLookupFromTheProgramsFolder_InItsDataDirectory()
		{
			string file = Path.GetTempFileName();
			File.WriteAllText(file, "<dataloader><data name=\"Test\" assembly=\"TormeriaEmuTools.Tests.dll\" typename=\"" + typeof(Lookup).FullName + "\" datadirectory=\"test\"/></dataloader>");
			Addin.DataLoader loader = new Addin.DataLoader(file, "/data");
			loader.Load();
			File.Delete(file);

			Assert.True(loader.Contains("Test"));
			Assert.Equal(Path.Combine("/data", "test"), ((Lookup)loader["Test"]).Directory);
			Assert.NotSame(loader["Test"], loader["Test"]);
			Assert.Null(loader["Other"]);
		}
	}
}
