/*
 * Drives the Buffs add-in page through its dialogs inside a Running program, then checks the
 * add-in's combined effects, the buff viewer panel and the character values they change. Each
 * dialog is answered by a handler registered with Running.WhenShown before the click that opens
 * it, so the handler is already in place when the form appears. When one dialog opens another, the
 * inner handler is registered inside the outer one, just before the button that opens the inner
 * form. SetNanoBuffs, Pick and WhenAdding wrap these chains, so a test body only says what to pick
 * and then asserts on the results.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Tormeria.EmuTools.CustomBuffs;
using Tormeria.EmuTools.CustomBuffs.NamedBuffs;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Xunit;

namespace Tormeria.EmuTools.Tests
{
	public class BuffsPageTests
	{
		/// <summary>
		/// Casts the add-in registered under "Buffs" to IAddinPage and returns the effect set it
		/// currently hands to the character.
		/// </summary>
		private static IEffects Buffs(Running program)
		{
			return ((IAddinPage)program.Addins["Buffs"]).Buffs;
		}

		/// <summary>How many groups of lines a summary has placed in its columns to draw.</summary>
		private static int Groups(Control page, string summary)
		{
			int groups = 0;
			// Reads the private Columns list of the summary's first child by reflection; each
			// entry has its own Column list, and the counts are summed, so two columns holding 1
			// and 0 groups give 1.
			foreach (object column in (System.Collections.ArrayList)Running.Field(Running.Find<Control>(page, summary).Controls[0], "Columns"))
				groups += ((System.Collections.ArrayList)Running.Field(column, "Column")).Count;
			return groups;
		}

		private static void Click(Control form, string button)
		{
			Running.Find<Button>(form, button).PerformClick();
		}

		/// <summary>
		/// Looks only two levels deep, profession nodes and then their direct children, matching
		/// exact Text; returns null when either level has no match.
		/// </summary>
		private static TreeNode Node(TreeView tree, string profession, string nano)
		{
			foreach (TreeNode prof in tree.Nodes)
				if (prof.Text == profession)
					foreach (TreeNode node in prof.Nodes)
						if (node.Text == nano)
							return node;
			return null;
		}

		/// <summary>Answers the next skill dialog by adding these skills and pressing OK.</summary>
		private static void WhenAdding(params string[] skills)
		{
			// Only registers the handler; the caller must then click the button that opens the
			// SkillAdder. Each skill is selected in lstNot by exact text and moved with btnAdd, in
			// the order given.
			Running.WhenShown<SkillAdder>(delegate(SkillAdder adder)
			{
				ListBox available = Running.Find<ListBox>(adder, "lstNot");
				foreach (string skill in skills)
				{
					available.SelectedIndex = available.FindStringExact(skill);
					Click(adder, "btnAdd");
				}
				adder.btnOK.PerformClick();
			});
		}

		/// <summary>Set Nano Buffs: picks each nano as caster or target and applies it.</summary>
		private static void SetNanoBuffs(Running program, Action<ProfNanoForm> pick, string remove)
		{
			// The picker handler is registered inside the AOBuffForm handler, so it is in place
			// before btnAdd opens the ProfNanoForm; the picker closes before the removal and OK
			// steps run.
			Running.WhenShown<AOBuffForm>(delegate(AOBuffForm form)
			{
				Running.WhenShown<ProfNanoForm>(delegate(ProfNanoForm picker)
				{
					pick(picker);
					Click(picker, "btnClose");
				});
				Click(form, "btnAdd");
				ListBox chosen = Running.Find<ListBox>(form, "lstDisplayed");
				// A null remove skips removal, and every applied nano is kept.
				if (remove != null)
				{
					chosen.SelectedIndex = chosen.FindStringExact(remove);
					Click(form, "btnRemove");
				}
				form.btnOK.PerformClick();
			});
			// This click on the Buffs tab starts the whole chain; both handlers run before it
			// returns to the test.
			Click(program.Tab("Buffs"), "btnAOBuffs");
		}

		private static void Pick(ProfNanoForm picker, string profession, string nano, bool caster)
		{
			picker.treeView1.SelectedNode = Node(picker.treeView1, profession, nano);
			// The box is toggled through OnClick by reflection, so the same handling as a user
			// click runs. It fires only when the state differs from caster, so calling Pick twice
			// with the same flag leaves the box as it is.
			if (picker.chkNCU.Checked != caster)
				Running.Call(picker.chkNCU, "OnClick", EventArgs.Empty);
			picker.btnApply.PerformClick();
		}

		[Fact]
		public void SetNanoBuffs_PickerShowsTheNano_ApplyAddsIt_RemoveDropsOne_OkPutsThemOnThePage()
		{
			using (Running program = new Running())
			{
				SetNanoBuffs(program, delegate(ProfNanoForm picker)
				{
					// Confirms the tree lists Battle Focus under Soldier before the node is
					// selected.
					Assert.Equal(new string[] { "Battle Focus" }, new string[] { Node(picker.treeView1, "Soldier", "Battle Focus").Text });
					picker.treeView1.SelectedNode = Node(picker.treeView1, "Soldier", "Battle Focus");
					Assert.Equal("This nano has a caster and target effects", picker.lblInfo.Text);
					Assert.True(picker.chkNCU.Visible);
					Assert.Equal("8", picker.lblNCU.Text);
					// Reads the private effects field of the summary's inner control to see what
					// the picker previews. Toggling the box switches the preview from effect 116
					// to 113, and the NCU label from 8 to 4.
					IEffects shown = (IEffects)Running.Field(picker.effectsSummary1.Controls[0], "effects");
					Assert.Equal(new int[] { 116 }, shown.IDs);
					Running.Call(picker.chkNCU, "OnClick", EventArgs.Empty);
					Assert.Equal("4", picker.lblNCU.Text);
					shown = (IEffects)Running.Field(picker.effectsSummary1.Controls[0], "effects");
					Assert.Equal(new int[] { 113 }, shown.IDs);
					picker.btnApply.PerformClick();

					// Team Vitality is applied here but removed again through the remove argument,
					// so only Battle Focus and Improved Strength reach the page.
					Pick(picker, "Doctor", "Team Vitality", true);
					Assert.Equal("This nano is a team effect", picker.lblInfo.Text);
					Assert.Equal("30", picker.lblNCU.Text);
					Pick(picker, "Generic", "Improved Strength", true);
					Assert.Equal("This nano is self only effect", picker.lblInfo.Text);
				}, "Team Vitality");

				TabPage page = program.Tab("Buffs");
				// Battle Focus was applied in its 113 form and Improved Strength adds 10 to effect
				// 16. Nothing supplies effect 1, so GetByID returns null.
				Assert.Equal(10, Buffs(program).GetByID(113).Value);
				Assert.Equal(10, Buffs(program).GetByID(16).Value);
				Assert.Null(Buffs(program).GetByID(1));
				// The panel holds one control besides the buff boxes, so subtracting it leaves the
				// two kept nanos.
				Assert.Equal(2, Running.Find<Panel>(page, "panBuffViewer").Controls.Count - 1);
			}
		}

		[Fact]
		public void TickingBuffsOffAndOn_ChangesTheSummaryAndTheCharacter()
		{
			using (Running program = new Running())
			{
				SetNanoBuffs(program, delegate(ProfNanoForm picker) { Pick(picker, "Generic", "Improved Strength", true); }, null);
				// Strength starts at 6, and Improved Strength's 10 gives 16; unticking its box in
				// the viewer drops it back to 6 and empties the summary tab.
				Assert.Equal(16, program.Value("selStrength"));
				TabPage page = program.Tab("Buffs");
				Control box = Running.Find<Panel>(page, "panBuffViewer").Controls[1];
				Running.Call(Running.Find<CheckBox>(box, "checkBox1"), "OnClick", EventArgs.Empty);
				Assert.Equal(6, program.Value("selStrength"));
				Running.Find<TabControl>(page, "tabControl1").SelectedIndex = 1;
				Assert.Equal(0, PerksPageTests.Shown(page, "effectsSummary2").Count());

				Running.Call(Running.Find<CheckBox>(box, "checkBox1"), "OnClick", EventArgs.Empty);
				Assert.Equal(16, program.Value("selStrength"));
				// Selecting tab 0 and then tab 1 again makes SelectedIndex really change, so the
				// summary tab is selected anew rather than being set to the index it already has.
				Running.Find<TabControl>(page, "tabControl1").SelectedIndex = 0;
				Running.Find<TabControl>(page, "tabControl1").SelectedIndex = 1;
				Assert.Equal(10, PerksPageTests.Shown(page, "effectsSummary2").GetByID(16).Value);
				// After re-ticking, the summary holds one group, carrying effect 16 at 10.
				Assert.Equal(1, Groups(page, "effectsSummary2"));
			}
		}

		[Fact]
		public void SetCustomBuffs_EditAddsSetsRenamesAndDeletesNamedBuffFiles_AndSelectsThem()
		{
			// Named buffs are read from and written to a custombuffs folder under the test's base
			// directory; the finally block below removes what this test writes.
			string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "custombuffs");
			using (Running program = new Running())
			{
				try
				{
					// The NamedBuffForm handler is registered before btnEdit opens the editor; the
					// rest of this handler runs only after the editor has closed.
					Running.WhenShown<CustomSelectForm>(delegate(CustomSelectForm select)
					{
						Running.WhenShown<NamedBuffForm>(delegate(NamedBuffForm edit)
						{
							edit.lstBuffs.SelectedIndex = edit.lstBuffs.FindStringExact("Party Buffs");
							Click(edit, "btnAdd");
							Running.Find<TextBox>(edit, "txtName").Text = "Test Buff";
							WhenAdding("Treatment");
							Click(edit, "btnEffects");
							// Enters 7 in the first effect row that Treatment added; the saved
							// file then records it as buff 124 with value 7.
							Running.Enter((ItemSelectEx)Running.Find<Control>(edit, "itemSelectInnerPane1").Controls[0], 7);
							Click(edit, "btnSave");
							Assert.Contains("name=\"Test Buff\"", File.ReadAllText(Path.Combine(folder, "Test Buff.cbuff")));
							Assert.Equal("Test Buff", edit.lstBuffs.SelectedItem);

							// Saving after a rename keeps writing to the file named after the
							// first save, "Test Buff.cbuff", with only the name attribute changed.
							Running.Find<TextBox>(edit, "txtName").Text = "Renamed Buff";
							Click(edit, "btnSave");
							string saved = File.ReadAllText(Path.Combine(folder, "Test Buff.cbuff"));
							Assert.Contains("name=\"Renamed Buff\"", saved);
							Assert.Contains("<buff id=\"124\" value=\"7\" />", saved);
							Assert.Equal("Renamed Buff", edit.lstBuffs.SelectedItem);

							Click(edit, "btnDelete");
							Assert.False(File.Exists(Path.Combine(folder, "Test Buff.cbuff")));

							// A new buff has nothing saved to delete, and a new set of effects is
							// unsaved until Save: closing asks first.
							edit.lstBuffs.SelectedIndex = edit.lstBuffs.FindStringExact("Party Buffs");
							// A freshly added buff has no file yet, so Delete leaves the list
							// intact and Party Buffs is still present.
							Click(edit, "btnAdd");
							Click(edit, "btnDelete");
							Assert.NotEqual(-1, edit.lstBuffs.FindStringExact("Party Buffs"));
							WhenAdding("Stamina");
							Click(edit, "btnEffects");
							bool asked = false;
							// Answers the confirmation box, matched by its "Close" caption, with
							// Yes; the flag proves that closing with unsaved effects asked first.
							Running.WhenShown("Close", delegate(Form box)
							{
								asked = true;
								box.DialogResult = DialogResult.Yes;
							});
							Click(edit, "btnClose");
							Assert.True(asked);
						});
						select.btnEdit.PerformClick();
						ListBox available = Running.Find<ListBox>(select, "lstNot");
						// Once the editor is closed, neither the renamed nor the original name is
						// offered, because the file was deleted.
						Assert.Equal(-1, available.FindStringExact("Renamed Buff"));
						Assert.Equal(-1, available.FindStringExact("Test Buff"));
						available.SelectedIndex = available.FindStringExact("Party Buffs");
						Click(select, "btnAdd");
						select.btnOK.PerformClick();
					});
					Click(program.Tab("Buffs"), "btnNamed");
				}
				finally
				{
					// Runs even when an assert fails, and deletes every .cbuff except Party
					// Buffs.cbuff so later runs start from the same folder.
					foreach (string file in Directory.GetFiles(folder, "*.cbuff"))
						if (Path.GetFileName(file) != "Party Buffs.cbuff")
							File.Delete(file);
				}
				// Selecting Party Buffs gives effect 16 a value of 5 and raises life from its
				// starting 38 to 88.
				Assert.Equal(5, Buffs(program).GetByID(16).Value);
				Assert.Equal("Life: 88", program.Text("lblLife"));
			}
		}

		[Fact]
		public void SetIndividualBuffs_ShowsTheChosenSkillsAsValueRows()
		{
			using (Running program = new Running())
			{
				WhenAdding("Strength", "Pistol");
				TabPage page = program.Tab("Buffs");
				Click(page, "btnAdHoc");
				Control viewer = Running.Find<Panel>(page, "panBuffViewer");
				// Rows come back with Pistol at index 1 and Strength at index 2, and index 0 is
				// another control. Entering 12 on Strength gives 6 + 12 = 18.
				Assert.Equal("Pistol", ((ItemSelectEx)viewer.Controls[1]).SkillName);
				Assert.Equal("Strength", ((ItemSelectEx)viewer.Controls[2]).SkillName);
				Running.Enter((ItemSelectEx)viewer.Controls[2], 12);
				Assert.Equal(18, program.Value("selStrength"));
			}
		}

		[Fact]
		public void BuffsSaveDataThenLoadData_BringsThemBack_ClearEmpties_AndViewOpensTheFocusedNano()
		{
			XmlDocument saved;
			using (Running program = new Running())
			{
				SetNanoBuffs(program, delegate(ProfNanoForm picker) { Pick(picker, "Soldier", "Battle Focus", false); }, null);
				WhenAdding("Stamina");
				Click(program.Tab("Buffs"), "btnAdHoc");
				// Enters 4 into the Stamina row; after the reload it reads back as effect 18.
				Running.Enter((ItemSelectEx)Running.Find<Panel>(program.Tab("Buffs"), "panBuffViewer").Controls[3], 4);
				// The save is taken from this instance, which is disposed before a fresh one loads
				// it.
				saved = ((ISaveData)program.Addins["Buffs"]).SaveData();
			}

			using (Running program = new Running())
			{
				((ISaveData)program.Addins["Buffs"]).LoadData(saved);
				Assert.Equal(10, Buffs(program).GetByID(113).Value);
				// Battle Focus was picked as non-caster, so only its 113 effect survives the round
				// trip, not 116.
				Assert.Null(Buffs(program).GetByID(116));
				Assert.Equal(4, Buffs(program).GetByID(18).Value);

				Control box = Running.Find<Panel>(program.Tab("Buffs"), "panBuffViewer").Controls[1];
				// Focusing the nano box makes CurrentItemID return that nano's id in the "AOID="
				// form.
				Running.Call(box, "OnGotFocus", EventArgs.Empty);
				Assert.Equal("AOID=260004", ((ISaveData)program.Addins["Buffs"]).CurrentItemID);

				// Clear empties the effect set and removes every control from the viewer panel,
				// including the one that is not a buff box.
				program.Menu("Buffs", "Clear").PerformClick();
				Assert.Equal(0, Buffs(program).Count());
				Assert.Equal(0, Running.Find<Panel>(program.Tab("Buffs"), "panBuffViewer").Controls.Count);
			}
		}
	}
}
