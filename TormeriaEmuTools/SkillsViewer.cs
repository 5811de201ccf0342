/*
 * Shows a character's skills by category in a panel, one prebuilt pane per category, switched by a
 * list box selection. The constructor builds every category pane up front and then selects the
 * first entry, so the first category appears at once. Key -1 holds a user-chosen set of skills,
 * rebuilt after the selection dialog closes with OK. When a skill item gains focus, its
 * description is sent through OnInfo, and losing focus sends empty text.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Runtime.CompilerServices;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Skills.Item;
using Tormeria.EmuTools.Skills.Item;
using Tormeria.EmuTools.Skills.Character;
using Tormeria.EmuTools.Skills.Title;
using Tormeria.EmuTools.Addin.Config;
using Tormeria.EmuTools.Interface.Skills.Character;

namespace Tormeria.EmuTools
{
	/// <summary>
	/// A class for showing character skills
	/// </summary>
	internal class SkillsViewer
	{
		/// <summary>
		/// Maps display name to skill item for the user's chosen set; the dialog handler fills it
		/// and PreLoadMySkills reads it.
		/// </summary>
		internal System.Collections.SortedList MySkills = new SortedList();

		/// <summary>
		/// Both tables share keys: a category ID, or -1 for the chosen set. This one holds each
		/// pane's data manipulators, the other the pane itself.
		/// </summary>
		private Hashtable SkillsDisplay = new Hashtable();
		private Hashtable SkillPanels = new Hashtable();
		private ListBox SkillSelection;
		private Panel Display;
		private ISkillItemCollection Skills;
		private Tormeria.EmuTools.Skills.Character.CharacterSkillCollection CharacterSkills;

		private InfoEventHandler infoHandler;

		/// <summary>
		/// The accessors are synchronized on the instance, so adding and removing handlers from
		/// several threads cannot lose an update.
		/// </summary>
		public event InfoEventHandler OnInfo {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { infoHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { infoHandler -= value;	}
		}

		public SkillsViewer(ListBox skillSelection, Panel display, ISkillItemCollection skills, Button mySkills, CharacterSkillCollection characterSkills)
		{
			SkillSelection = skillSelection;
			Display = display;
			Skills = skills;
			CharacterSkills = characterSkills;
			
			PreLoadSkills();

			SkillSelection.SelectedIndexChanged += new EventHandler(SkillSelection_SelectedIndexChanged);
			mySkills.Click += new EventHandler(mySkills_Click);

			// The handlers are attached first, so this selection change raises
			// SelectedIndexChanged and displays the first category; the list must already hold at
			// least one item.
			SkillSelection.SelectedIndex = 0;
		}

		private void RaiseInfoEvent(string text)
		{
			if ( infoHandler != null ) {
				infoHandler(text);
			}
		}

		private void SkillSelection_SelectedIndexChanged(object sender, EventArgs e)
		{
			// find which skill was selected
			ListItem li = (ListItem)SkillSelection.SelectedItem;

			// re-display that category
			DisplaySkills(li.Value);
		}

		/// <summary>
		/// Rebuilds nothing; it only re-shows the current pane.
		/// </summary>
		internal void Redraw()
		{
			// find which category is active
			ListItem li = (ListItem)SkillSelection.SelectedItem;

			// re-display that category
			DisplaySkills(li.Value);
		}

		internal void PreLoadMySkills()
		{
			ArrayList al = new ArrayList();
			ItemSelectPane pane = new ItemSelectPane();

			pane.Size = Display.ClientSize;
			pane.Location = new System.Drawing.Point( 0, 0);
			pane.ShowFocusRect = true;
			pane.ItemGotFocus += new EventHandler(pane_ItemGotFocus);
			pane.ItemLostFocus += new EventHandler(pane_ItemLostFocus);

			// Old -1 entries are removed first because Hashtable.Add throws on an existing key.
			if ( SkillsDisplay.ContainsKey(-1) )
				SkillsDisplay.Remove(-1);
			if ( SkillPanels.ContainsKey(-1) )
				SkillPanels.Remove(-1);

			SkillsDisplay.Add(-1, al);
			SkillPanels.Add(-1, pane);
	
			int no = 0;
			for (int i = 0; i < MySkills.Count; i++) {
				SkillItem s = (SkillItem)MySkills.GetByIndex(i);

				// only list visible skills
				if (s.Show) {
					bool minmax = true;
		
					// Min and max controls are shown only when both the skill and its parent
					// category are editable.
					if ( s.Editable == false || s.ParentCategory.Editable == false )
						minmax = false;

					// Skills the character lacks are left out of the pane.
					if ( CharacterSkills.Contains( s.ID ) ) {
						pane.Add( ((SkillCalculator)CharacterSkills[s.ID]).DataManipulator(), minmax);
						al.Add( ((SkillCalculator)CharacterSkills[s.ID]).DataManipulator() );
					}
				
					no++;
				}			
			}

			// Render runs after all items are added.
			pane.Render();
		}

		private void PreLoadSkills()
		{
			foreach (int i in Skills.Categories.GetIDs() ) {

				// first get the Category object
				SkillCategory cat = (SkillCategory)Skills.Categories[i];

				// an array where a reference to each item will be placed
				ArrayList al = new ArrayList();

				// and where it'll be displayed	(the pane)
				ItemSelectPane pane = new ItemSelectPane();

				pane.Size		= Display.ClientSize;
				pane.Location	= new System.Drawing.Point( 0, 0);

				pane.ShowFocusRect = true;
				pane.ItemGotFocus +=new EventHandler(pane_ItemGotFocus);
				pane.ItemLostFocus += new EventHandler(pane_ItemLostFocus);

				SkillsDisplay.Add( i, al);
				SkillPanels.Add( i, pane);

				bool minmax = cat.Editable;
	
				int no = 0;
				// run through each skill in the category
				for (int j = 0; j < cat.Count; j++) {
					SkillItem s = (SkillItem)cat[j];

					if ( s.Show ) {
						// Reset for each skill, so one non-editable skill does not turn off min
						// and max for the skills after it.
						minmax = cat.Editable;
						if ( s.Editable == false )
							minmax = false;

						if ( CharacterSkills.Contains(s.ID) ) {
							// Set before each Add, so after the loop the pane keeps the value of
							// the last skill added.
							pane.MinMax = minmax;

							pane.Add( ((SkillCalculator)CharacterSkills[s.ID]).DataManipulator(), minmax);
							al.Add( ((SkillCalculator)CharacterSkills[s.ID]).DataManipulator());
						}
					
						no++;
					}
				}

				pane.Render();
			}
		}

		private void DisplaySkills(int CatID)
		{
			// The panel is hidden with layout suspended while its single child pane is swapped; a
			// CatID with no pane leaves the panel empty.
			Display.Visible = false;
			Display.SuspendLayout();

			Display.Controls.Clear();

			if ( SkillPanels.ContainsKey(CatID) )
				Display.Controls.Add( (ItemSelectPane)SkillPanels[CatID] );

			Display.Visible = true;
			Display.ResumeLayout(true);
		}

		private void mySkills_Click(object sender, EventArgs e)
		{
			SkillAdder sa = new SkillAdder();

			// Only skills marked Show are offered; the current chosen set fills the dialog's used
			// list.
			foreach (int skillId in ((Tormeria.EmuTools.Skills.Item.SkillItemCollection)Skills).GetIds() ) {
				if (((Tormeria.EmuTools.Skills.Item.SkillItem)Skills[skillId]).Show) {
					ListItem li = new ListItem( GlobalSettings.Lookup.AttributeName(skillId), skillId);
					sa.SkillsAvailable.Add( li.Name, li);
				}
			}
			
			foreach (ISkillItem s in MySkills.Values ) {
				ListItem li = new ListItem( GlobalSettings.Lookup.AttributeName(s.ID), s.ID);
				sa.SkillsUsed.Add( li.Name, li);
			}

			// Cancelling leaves MySkills and the -1 pane unchanged.
			if ( sa.ShowDialog() == DialogResult.OK ) {
				// clear old skills from the collection
				MySkills.Clear();
				
				// fill up with new ones
				foreach (int id in sa.SkillsUsed.Keys ) {
					// Keyed by display name, so the chosen set is listed in name order.
					MySkills.Add( GlobalSettings.Lookup.AttributeName(id), Skills[id] );
				}
				// The -1 pane is rebuilt before anything is shown so the display picks up the new
				// pane.
				PreLoadMySkills();
				
				if ( ((ListItem)SkillSelection.SelectedItem).Value == -1 ) {
					DisplaySkills(-1);
				}
				// this'll refresh the minmax values for missing skills etc
				Redraw();
			}
		}

		private void pane_ItemGotFocus(object sender, EventArgs e)
		{
			string text = ((ItemSelectEx)sender).SkillName;
			
			// The focused item's skill name is mapped back to an attribute number to find its
			// calculator.
			ICharacterSkill skill = CharacterSkills[DefaultPage.Lookup.AttributeNum(text)];

			// The first matching type wins, so a calculator matching more than one branch uses the
			// earliest; a type matching none raises no event.
			if( skill is AbilityCalculator ) {
				RaiseInfoEvent(SkillStringParser.ParseSkill( (AbilityCalculator)skill ));
			}
			else if( skill is SkillCalculator ) {
				RaiseInfoEvent(SkillStringParser.ParseSkill( (SkillCalculator)skill, Skills[skill.ID]));
			}
			else if ( skill is HpCalculator ) {
				RaiseInfoEvent(SkillStringParser.ParseSkill( (HpCalculator)skill ));
			}
			else if ( skill is NpCalculator ) {
				RaiseInfoEvent(SkillStringParser.ParseSkill( (NpCalculator)skill ));
			}
		}

		private void pane_ItemLostFocus(object sender, EventArgs e)
		{
			RaiseInfoEvent(string.Empty);
		}

	} // End Class

} // End NameSpace
