/*
 * Acts as the default character page. It owns the skill emulator, the view control and the level
 * data, and keeps the character model and the view in step. Initialise must run first: it fills
 * the breed, profession and category lists, builds the skills viewer and level data, and wires the
 * control and character events that the other methods rely on. Level, profession and breed edits
 * flow from the view into the character, while character change events flow back into the labels
 * and the effects summary. SaveData and LoadData turn level, profession, breed, chosen skills and
 * base values into XML and back.
 */
using System;
using System.Windows.Forms;


namespace Tormeria.EmuTools
{
	public class DefaultPage : Tormeria.EmuTools.Interface.Addin.Default.IAddinDefaultPage, Tormeria.EmuTools.Interface.Addin.ISaveData
	{
		/// <summary>
		/// Shared by every instance. The label and selector focus handlers resolve skill names
		/// through it, while the rest of the page uses GlobalSettings.Lookup.
		/// </summary>
		public static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();

		private const string NAME = "Character";
		/// <summary>
		/// Stays empty until Initialise sets it. The emulator is built from this value on first
		/// use, so it must be set before the SkillEmulator property is first read.
		/// </summary>
		private string WorkingDirectory = string.Empty;

		/// <summary>
		/// Element and attribute names shared by SaveData and LoadData; renaming one means files
		/// written by one side no longer match what the other reads.
		/// </summary>
		private const string VERSION_ATTRIBUTE = "version";
		private const string DOCUMENT_ELEMENT = "character";
		private const string MYSKILLS_ELEMENT = "myskills";
		private const string MYSKILL_ELEMENT = "myskill";
		private const string ID_ATTRIBUTE = "id";

		private const string VALUE_ATTRIBUTE = "value";
		private const string SKILLVALUES_ELEMENT = "skillvalues";
		private const string SKILLVALUE_ELEMENT = "skillvalue";

		#region Instance variables

		/// <summary>
		/// Created lazily by GetSkillEmulatorObject. Several methods use this field directly rather
		/// than the property, so they depend on Initialise having read the property first.
		/// </summary>
		private SkillEmulator skillEmulator = null; 
		/// <summary>
		/// Created in Initialise; its MySkills collection holds the user's chosen skills keyed by
		/// skill name.
		/// </summary>
		private SkillsViewer skillsViewer = null;
		/// <summary>
		/// Created in Initialise and bound to the level selector; its changes are pushed into the
		/// character by level_OnDataChanged.
		/// </summary>
		private LevelManipulator levelData = null;

		/// <summary>
		/// Written as the version attribute on the root of each saved document.
		/// </summary>
		private readonly int SaveVersion = 1;

		private DefaultView display = null;

		#endregion

		/// <summary>
		/// Set only when the stats form is opened from the menu; ShowEffects feeds it only while it
		/// is visible.
		/// </summary>
		private TotalForm _TotalForm = null;

		/// <summary>
		/// Creates the emulator on the first call and returns that same instance afterwards, so
		/// this page and any page given this emulator work on one character.
		/// </summary>
		private SkillEmulator GetSkillEmulatorObject()
		{
			if(skillEmulator == null)
			{
				skillEmulator = new SkillEmulator(WorkingDirectory);
			}

			return skillEmulator;
		}

		/// <summary>
		/// Writes the document with an XmlTextWriter into a StringBuilder and then parses that text
		/// back into an XmlDocument. The root carries version, level, profession and race; myskills
		/// lists each chosen skill by numeric id; skillvalues lists each skill that has a Base
		/// buff, with that buff's value.
		/// </summary>
		public System.Xml.XmlDocument SaveData()
		{
			System.Text.StringBuilder	sb = new System.Text.StringBuilder();
			System.IO.StringWriter	sw = new System.IO.StringWriter(sb);
			System.Xml.XmlTextWriter	w = new System.Xml.XmlTextWriter(sw);

			w.Formatting = System.Xml.Formatting.Indented; 
			// Passing true marks the XML declaration as standalone.
			w.WriteStartDocument(true);
			w.WriteStartElement(DefaultPage.DOCUMENT_ELEMENT);
			w.WriteAttributeString(VERSION_ATTRIBUTE,SaveVersion.ToString());
			w.WriteAttributeString("level", levelData.Value.ToString());
			// Profession and race are stored as the Value of the selected ListItem, so each combo
			// box must have a selection when saving.
			w.WriteAttributeString("profession", ((ListItem)GetDisplay().cbProfessions.SelectedItem).Value.ToString());
			w.WriteAttributeString("race", ((ListItem)GetDisplay().cbBreeds.SelectedItem).Value.ToString());
			w.WriteStartElement(MYSKILLS_ELEMENT);
			// MySkills is keyed by name, so each key is turned back into its numeric attribute id
			// for storage; LoadData reverses this with AttributeName.
			foreach(string key in skillsViewer.MySkills.Keys)
			{
				int id = Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum(key);
				w.WriteStartElement(MYSKILL_ELEMENT);
				w.WriteAttributeString(ID_ATTRIBUTE, id.ToString());
				w.WriteEndElement();
			}
			w.WriteEndElement();

			w.WriteStartElement(SKILLVALUES_ELEMENT);
			foreach(int id in skillEmulator.Character.Skills.GetSkillIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	skill = skillEmulator.Character.Skills[id];
				// Skills without a Base buff are not written, and LoadData then leaves such skills
				// at whatever value they already have.
				if(skill.Buffs.Contains("Base"))
				{
					w.WriteStartElement(SKILLVALUE_ELEMENT);
					w.WriteAttributeString(ID_ATTRIBUTE, skill.ID.ToString());
					w.WriteAttributeString(VALUE_ATTRIBUTE, skill.Buffs["Base"].Value.ToString());
					w.WriteEndElement();
				}
			}
			w.WriteEndElement();
			w.WriteEndElement();
			w.WriteEndDocument();
			// Closing the writer flushes all pending output into sb before its text is parsed.
			w.Close();

			System.Xml.XmlDocument	doc = new System.Xml.XmlDocument();

			doc.LoadXml(sb.ToString());

			return doc;
		}

		public string FileExtension { get { return "char"; } }

		public string Title { get { return NAME; } }

		public void UnInitialise()
		{
		}

		/// <summary>
		/// Builds a new menu every time it is read, with click handlers bound to this page;
		/// MainForm copies these items into the page's own top-level menu.
		/// </summary>
		public System.Windows.Forms.MainMenu SubMenu
		{
			get
			{
				System.Windows.Forms.MainMenu menu = new MainMenu();

				System.Windows.Forms.MenuItem item = new MenuItem("Show All Stats Form");
				item.Click += new EventHandler(itemShowStats_Click);
				menu.MenuItems.Add(item);
				item = new MenuItem("-");
				menu.MenuItems.Add(item);
				
				item = new MenuItem("Max Abilities");
				item.Click += new EventHandler(itemMaxAbilities_Click);
				menu.MenuItems.Add(item);

				item = new MenuItem("Min Abilities");
				item.Click += new EventHandler(itemMinAbilities_Click);
				menu.MenuItems.Add(item);
				
				item = new MenuItem("-");
				menu.MenuItems.Add(item);
				
				item = new MenuItem("Max MySkills");
				item.Click += new EventHandler(itemMaxMySkills_Click);
				menu.MenuItems.Add(item);

				item = new MenuItem("Min MySkills");
				item.Click += new EventHandler(itemMinMySkills_Click);
				menu.MenuItems.Add(item);

				return menu;
			}
		}

		public Tormeria.EmuTools.Interface.Addin.ISkillEmulator SkillEmulator { get { return GetSkillEmulatorObject(); } }

		/// <summary>
		/// Expects a document in the SaveData layout and a page that has been Initialised. The
		/// steps run in a fixed order: header values and selections, then MySkills, then ability
		/// base values, then skill base values, then a full refresh with IP recalculation.
		/// </summary>
		public void LoadData(System.Xml.XmlDocument doc)
		{
			#region Prepare

			// Clearing first means MySkills ends up holding exactly the skills listed in the file.
			skillsViewer.MySkills.Clear();
			
			int level = int.Parse(doc.DocumentElement.Attributes["level"].InnerXml);
			int profession = int.Parse(doc.DocumentElement.Attributes["profession"].InnerXml);
			int race = int.Parse(doc.DocumentElement.Attributes["race"].InnerXml);

			levelData.Value = level;
			// Setting SelectedItem fires the SelectedIndexChanged handler wired in Initialise when
			// the selection changes, which copies the value into the character. An id matching no
			// item leaves the current selection as it is.
			foreach(ListItem item in GetDisplay().cbProfessions.Items)
			{
				if(item.Value == profession)
				{
					GetDisplay().cbProfessions.SelectedItem = item;
				}
			}
			foreach(ListItem item in GetDisplay().cbBreeds.Items)
			{
				if(item.Value == race)
				{
					GetDisplay().cbBreeds.SelectedItem = item;
				}
			}
			#endregion

			#region My Skills

			// Each stored id becomes a name key through AttributeName, paired with the emulator's
			// skill item for that id; PreLoadMySkills and Redraw then rebuild the viewer from the
			// refilled list.
			foreach(System.Xml.XmlNode node in doc.DocumentElement[MYSKILLS_ELEMENT].ChildNodes)
			{
				int id = int.Parse(node.Attributes[ID_ATTRIBUTE].InnerText);
				skillsViewer.MySkills.Add(
					Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeName(id),
					skillEmulator.Skills[id]);
			}
			skillsViewer.PreLoadMySkills();
			skillsViewer.Redraw();

			#endregion

			#region Abilities

			// Abilities get their Base value and Recalc in a pass of their own, so every ability
			// is restored before the second pass touches any skill calculator.
			foreach(System.Xml.XmlNode node in doc.DocumentElement[SKILLVALUES_ELEMENT].ChildNodes)
			{
				int id	 = int.Parse(node.Attributes[ID_ATTRIBUTE].InnerText);
				int val	 = int.Parse(node.Attributes[VALUE_ATTRIBUTE].InnerText);

				if(skillEmulator.Character.Skills[id] is Tormeria.EmuTools.Skills.Character.AbilityCalculator)
				{
					skillEmulator.Character.Skills[id].Buffs.Add(val, "Base");
					((Tormeria.EmuTools.Skills.Character.AbilityCalculator)skillEmulator.Character.Skills[id]).Recalc();
				}
			}
			#endregion

			#region Skills

			// Walks the same entries again, now applying only skill calculators; ids of any other
			// skill kind are skipped in both passes.
			foreach(System.Xml.XmlNode node in doc.DocumentElement[SKILLVALUES_ELEMENT].ChildNodes)
			{
				int id	 = int.Parse(node.Attributes[ID_ATTRIBUTE].InnerText);
				int val	 = int.Parse(node.Attributes[VALUE_ATTRIBUTE].InnerText);

				if(skillEmulator.Character.Skills[id] is Tormeria.EmuTools.Skills.Character.SkillCalculator)
				{
					skillEmulator.Character.Skills[id].Buffs.Add(val, "Base");
					((Tormeria.EmuTools.Skills.Character.SkillCalculator)skillEmulator.Character.Skills[id]).Recalc();
				}
			}
			#endregion
			
			#region Misc

			// With every base value in place, the character refreshes its skills and recomputes
			// the IP spent.
			skillEmulator.Character.RefreshSkills();
			((Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character).RecalcAllIP();

			#endregion

			#region Misc

			// Removing before adding leaves exactly one subscription, since Initialise already
			// attached this handler and delegate removal matches on target and method; repeated
			// loads therefore never stack handlers.
			skillEmulator.Character.OnDataChanged -= new EventHandler(Character_OnDataChanged);
			skillEmulator.Character.OnDataChanged += new EventHandler(Character_OnDataChanged);
			#endregion
		}

		/// <summary>
		/// Sets the Base buff of every ability and skill calculator to 0 and recalculates each one,
		/// then refreshes skills and IP. The MySkills selection, level, profession and breed are
		/// left unchanged.
		/// </summary>
		public void Clear()
		{
			foreach(int id in skillEmulator.Character.Skills.GetSkillIDs())
			{
				if(skillEmulator.Character.Skills[id] is Tormeria.EmuTools.Skills.Character.AbilityCalculator)
				{
					skillEmulator.Character.Skills[id].Buffs.Add(0, "Base");
					((Tormeria.EmuTools.Skills.Character.AbilityCalculator)skillEmulator.Character.Skills[id]).Recalc();
				}
				if(skillEmulator.Character.Skills[id] is Tormeria.EmuTools.Skills.Character.SkillCalculator)
				{
					skillEmulator.Character.Skills[id].Buffs.Add(0, "Base");
					((Tormeria.EmuTools.Skills.Character.SkillCalculator)skillEmulator.Character.Skills[id]).Recalc();
				}
			}
			skillEmulator.Character.RefreshSkills();
			((Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character).RecalcAllIP();
		}

		/// <summary>
		/// Must run before any member that uses the skills viewer, the level data or the emulator
		/// field. Breeds and professions are loaded first so that each combo box has its first
		/// entry selected before the character reads those selections further down.
		/// </summary>
		public void Initialise(string workingDirectory)
		{
			// Set before LoadBreeds, whose read of SkillEmulator creates the emulator from this
			// directory.
			WorkingDirectory = workingDirectory;

			LoadBreeds();
			LoadProfessions();
			LoadCategories();

			Tormeria.EmuTools.Skills.Character.Character	character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;

			// The viewer receives the category list, the skills panel, the emulator's skill items,
			// the MySkills button and the character's skill collection.
			skillsViewer = new SkillsViewer(
				GetDisplay().lstSkillList,
				GetDisplay().panSkills, 
				this.SkillEmulator.Skills,
				GetDisplay().btnMySkills,
				(Tormeria.EmuTools.Skills.Character.CharacterSkillCollection)this.SkillEmulator.Character.Skills);


			character.OnIpChanged += new EventHandler(character_OnIpChanged);

			levelData = new LevelManipulator();
			levelData.Name = "Level";

			GetDisplay().selLevel.SetData(levelData);

			Tormeria.EmuTools.Skills.Character.AbilityCalculator	calc;

			// Each of the six abilities is looked up by name, its manipulator is bound to its
			// selector, and the selector's stats and focus events go to shared handlers that read
			// SkillName from the sender.
			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Strength")];
			GetDisplay().selStrength.SetData(calc.DataManipulator());
			GetDisplay().selStrength.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selStrength.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selStrength.LostFocus += new EventHandler(sel_LostFocus);

			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Agility")];
			GetDisplay().selAgility.SetData(calc.DataManipulator());
			GetDisplay().selAgility.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selAgility.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selAgility.LostFocus += new EventHandler(sel_LostFocus);

			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Stamina")];
			GetDisplay().selStamina.SetData(calc.DataManipulator());
			GetDisplay().selStamina.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selStamina.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selStamina.LostFocus += new EventHandler(sel_LostFocus);

			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Intelligence")];
			GetDisplay().selIntelligence.SetData(calc.DataManipulator());
			GetDisplay().selIntelligence.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selIntelligence.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selIntelligence.LostFocus += new EventHandler(sel_LostFocus);

			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Sense")];
			GetDisplay().selSense.SetData(calc.DataManipulator());
			GetDisplay().selSense.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selSense.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selSense.LostFocus += new EventHandler(sel_LostFocus);

			calc = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("Psychic")];
			GetDisplay().selPsychic.SetData(calc.DataManipulator());
			GetDisplay().selPsychic.OnShowStats += new EventHandler(sel_OnShowStats);
			GetDisplay().selPsychic.GotFocus += new EventHandler(sel_GotFocus);
			GetDisplay().selPsychic.LostFocus += new EventHandler(sel_LostFocus);

			// Level is copied through its string form into an int. Level, profession and race are
			// set here, before the change handlers below are attached, so these starting values do
			// not pass through those handlers.
			character.Level						= int.Parse(levelData.Value.ToString());
			character.Profession	= ((ListItem)GetDisplay().cbProfessions.SelectedItem).Value;
			character.Race			= ((ListItem)GetDisplay().cbBreeds.SelectedItem).Value;

			levelData.OnDataChanged += new EventHandler(level_OnDataChanged);
			GetDisplay().cbProfessions.SelectedIndexChanged	+= new EventHandler(cbProfessions_SelectedIndexChanged);
			GetDisplay().cbBreeds.SelectedIndexChanged		+= new EventHandler(cbBreeds_SelectedIndexChanged);

			// Changes to max nano and max health keep the Nano and Life labels current.
			character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("MaxNanoEnergy")].OnValueChanged += new EventHandler(NP_Change);
			character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("MaxHealth")].OnValueChanged += new EventHandler(HP_Change);

			GetDisplay().lblLife.MouseMove += new MouseEventHandler(lblLife_MouseMove);
			GetDisplay().lblLife.MouseLeave += new EventHandler(lblLife_MouseLeave);
			GetDisplay().lblNano.MouseMove += new MouseEventHandler(lblNano_MouseMove);
			GetDisplay().lblNano.MouseLeave += new EventHandler(lblNano_MouseLeave);

			// Fills the IP, title level, nano and life labels once with the starting values;
			// afterwards the handlers keep them current.
			SetIPView();
			SetTitleLevel();
			SetNP();
			SetHP();

			skillsViewer.OnInfo += new Tormeria.EmuTools.Interface.Addin.InfoEventHandler(skillsViewer_OnInfo);

			GetDisplay().tabControl1.SelectedIndexChanged += new EventHandler(tabControl1_SelectedIndexChanged);

			// Skills are refreshed before Character_OnDataChanged is attached, so this first
			// refresh does not trigger ShowEffects through that handler.
			character.RefreshSkills();
			character.OnDataChanged += new EventHandler(Character_OnDataChanged);
		}

		/// <summary>
		/// The first entry, My Skills with value -1, stands for the user's own selection; each
		/// skill category follows with its id as value.
		/// </summary>
		private void LoadCategories()
		{
			DefaultView	display = GetDisplay();
			display.lstSkillList.Items.Clear();
			display.lstSkillList.Items.Add(new ListItem("My Skills", -1));
			foreach(int id in this.SkillEmulator.Skills.Categories.GetIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Item.ISkillCategory item = this.SkillEmulator.Skills.Categories[id];
				display.lstSkillList.Items.Add(new ListItem(item.Name, item.ID));
			}
		}

		private void LoadProfessions()
		{
			DefaultView	display = GetDisplay();
			display.cbProfessions.Items.Clear();
			// Each profession becomes a ListItem of name and id, and the first one is selected
			// when any exist; LoadBreeds does the same for breeds.
			foreach(int id in this.SkillEmulator.Professions.GetIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Profession.IProfessionSkill item = this.SkillEmulator.Professions[id];
				ListItem listItem = new ListItem(item.Name, item.ID);
				display.cbProfessions.Items.Add(listItem);
			}
			if(display.cbProfessions.Items.Count > 0)
				display.cbProfessions.SelectedIndex = 0;
		}

		private void LoadBreeds()
		{
			DefaultView	display = GetDisplay();
			display.cbBreeds.Items.Clear();
			foreach(int id in this.SkillEmulator.Breeds.GetIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Breed.IBreed item = this.SkillEmulator.Breeds[id];
				ListItem listItem = new ListItem(item.Name, item.ID);
				display.cbBreeds.Items.Add(listItem);
			}
			if(display.cbBreeds.Items.Count > 0)
				display.cbBreeds.SelectedIndex = 0;
		}
	
		/// <summary>
		/// Creates the view on the first call and returns the same control afterwards, so every
		/// method works on one view.
		/// </summary>
		private DefaultView GetDisplay()
		{
			if(display == null)
			{
				display = new DefaultView();
			}

			return display;
		}

		#region IAddinDefaultPage Members

		public System.Windows.Forms.UserControl Display
		{
			get { return GetDisplay(); }
		}

		public string Name { get { return NAME; } }

		public void Activate()
		{
		}

		/// <summary>
		/// Applies one source's effects to the character under sourceName. For each skill: if this
		/// source had a buff there but buffs now has no entry, the buff is removed; otherwise, if
		/// buffs has an entry, its value is added under sourceName. For example, a source that gave
		/// skill 17 a value and then sends no entry for 17 loses that buff. RefreshSkills and
		/// ShowEffects then update values and the summary.
		/// </summary>
		public void UpdateBuffs(Tormeria.EmuTools.Interface.Data.IEffects buffs, string sourceName)
		{
			Tormeria.EmuTools.Skills.Character.Character	character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;
			foreach(int skillId in character.Skills.GetSkillIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	charSkill = character.Skills[skillId];

				if(charSkill.Buffs.Contains(sourceName) && (buffs.GetByID(skillId) == null))
				{
					charSkill.Buffs.Remove(sourceName);
				}
				else if(buffs.GetByID(skillId) != null)
					charSkill.Buffs.Add(buffs.GetByID(skillId).Value, sourceName);
			}

			character.RefreshSkills();
			ShowEffects();
		}

		public void Leave()
		{
		}
		#endregion

		#region Events

		public event Tormeria.EmuTools.Interface.Addin.InfoEventHandler OnInfo;
		/// <summary>
		/// Raises OnInfo only when there is a subscriber; handlers pass an empty string to clear
		/// the info text.
		/// </summary>
		private void RaiseInfoEvent(string text) { if(OnInfo!= null) OnInfo(text); }

		/// <summary>
		/// Pushes the new level into the character, then updates the IP and title level labels,
		/// which both depend on it.
		/// </summary>
		private void level_OnDataChanged(object sender, EventArgs e)
		{
			((Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character).Level = int.Parse(levelData.Value.ToString());
			SetIPView();
			SetTitleLevel();
		}

		/// <summary>
		/// Shows the wait cursor while the character takes the new profession; the finally block
		/// restores the default cursor even if that assignment throws.
		/// </summary>
		private void cbProfessions_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				GetDisplay().Cursor = System.Windows.Forms.Cursors.WaitCursor;
				((Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character).Profession	= ((ListItem)GetDisplay().cbProfessions.SelectedItem).Value;
			}
			finally
			{
				GetDisplay().Cursor = System.Windows.Forms.Cursors.Default;
			}
		}

		/// <summary>
		/// Same as the profession handler, but for the breed, which is stored as the character's
		/// Race.
		/// </summary>
		private void cbBreeds_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				GetDisplay().Cursor = System.Windows.Forms.Cursors.WaitCursor;
				((Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character).Race		= ((ListItem)GetDisplay().cbBreeds.SelectedItem).Value;
			}
			finally
			{
				GetDisplay().Cursor = System.Windows.Forms.Cursors.Default;
			}
		}

		private void SetIPView()
		{
			// Shows the IP left to spend: for 1500 available and 1200 used, the label reads IP:
			// 300.
			GetDisplay().lblIP.Text = "IP: " + (this.SkillEmulator.Character.IPAvailable - this.SkillEmulator.Character.IPUsed).ToString();
		}

		public string CurrentItemID { get { return string.Empty; } }

		private void SetHP()
		{
			Tormeria.EmuTools.Skills.Character.Character	character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;
			GetDisplay().lblLife.Text = "Life: " + character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("MaxHealth")].Value;
		}

		private void SetNP()
		{
			Tormeria.EmuTools.Skills.Character.Character	character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;
			GetDisplay().lblNano.Text = "Nano: " + character.Skills[Tormeria.EmuTools.Addin.Config.GlobalSettings.Lookup.AttributeNum("MaxNanoEnergy")].Value;
		}

		private void NP_Change(object sender, EventArgs e)
		{
			SetNP();
		}

		private void HP_Change(object sender, EventArgs e)
		{
			SetHP();
		}

		private void SetTitleLevel()
		{
			// The title level comes from the emulator's title table, looked up for the character's
			// current level.
			int	iTitleLevel = this.SkillEmulator.TitleLevels.GetIPTitle(this.SkillEmulator.Character.Level).TitleLevel;

			GetDisplay().lblTitleLevel.Text = "Title lvl: " + iTitleLevel;
		}

		#endregion

		#region Event handlers

		private void character_OnIpChanged(object sender, EventArgs e)
		{
			SetIPView();
		}

		private void sel_OnShowStats(object sender, EventArgs e)
		{
		}

		private void skillsViewer_OnInfo(string text)
		{
			RaiseInfoEvent(text);
		}

		/// <summary>
		/// Moves focus to the label and shows the max health breakdown in the info pane; the skill
		/// is cast to HpCalculator, so MaxHealth must be of that type.
		/// </summary>
		private void lblLife_MouseMove(object sender, MouseEventArgs e)
		{
			GetDisplay().lblLife.Focus();

			Tormeria.EmuTools.Skills.Character.Character					character	= (Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character;
			Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	skillHP = character.Skills[Lookup.AttributeNum("MaxHealth")];
			RaiseInfoEvent(SkillStringParser.ParseSkill((Tormeria.EmuTools.Skills.Character.HpCalculator)skillHP));			
		}

		private void lblLife_MouseLeave(object sender, EventArgs e)
		{
			RaiseInfoEvent(string.Empty);
		}


		/// <summary>
		/// Same as the life label, for max nano through NpCalculator.
		/// </summary>
		private void lblNano_MouseMove(object sender, MouseEventArgs e)
		{
			GetDisplay().lblNano.Focus();

			Tormeria.EmuTools.Skills.Character.Character					character	= (Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character;
			Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	skillNP = character.Skills[Lookup.AttributeNum("MaxNanoEnergy")];
			RaiseInfoEvent(SkillStringParser.ParseSkill((Tormeria.EmuTools.Skills.Character.NpCalculator)skillNP));			
		}

		private void lblNano_MouseLeave(object sender, EventArgs e)
		{
			RaiseInfoEvent(string.Empty);
		}

		/// <summary>
		/// The sender is one of the ability selectors wired in Initialise; only ability skills
		/// produce info text, and other kinds raise nothing.
		/// </summary>
		private void sel_GotFocus(object sender, EventArgs e)
		{
			string strSkillName = ((ItemSelectEx)sender).SkillName;

			Tormeria.EmuTools.Skills.Character.Character					character	= (Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character;
			Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	skill		= character.Skills[Lookup.AttributeNum(strSkillName)];

			if(skill is Tormeria.EmuTools.Skills.Character.AbilityCalculator)
				RaiseInfoEvent(SkillStringParser.ParseSkill((Tormeria.EmuTools.Skills.Character.AbilityCalculator)skill));			
		}

		private void sel_LostFocus(object sender, EventArgs e)
		{
			RaiseInfoEvent(string.Empty);
		}

		private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			ShowEffects();			
		}

		/// <summary>
		/// Takes a snapshot of every skill's current value as an Effect and hands the set and the
		/// skill items to the summary control, and to the stats form when it is open and visible.
		/// </summary>
		private void ShowEffects()
		{
			Effects	effs = new Effects();

			Tormeria.EmuTools.Skills.Character.Character					character	= (Tormeria.EmuTools.Skills.Character.Character)skillEmulator.Character;

			foreach(int id in character.Skills.GetSkillIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill	skill = character.Skills[id];
				effs.Add(new Effect(skill.ID, skill.Value));
			}
			GetDisplay().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
			GetDisplay().effectsSummary1.Effects = effs;
			// Nothing clears the reference when the form closes, so Visible decides whether the
			// form still receives updates.
			if(this._TotalForm != null && this._TotalForm.Visible)
			{
				this._TotalForm.Skills = this.skillEmulator.Skills;
				this._TotalForm.Effects = effs;
			}

		}

		private void Character_OnDataChanged(object sender, EventArgs e)
		{
			ShowEffects();
		}


		/// <summary>
		/// Opens a new stats form on each click, replacing the reference, and calls ShowEffects
		/// after Show so the form is already visible when the data is pushed.
		/// </summary>
		private void itemShowStats_Click(object sender, EventArgs e)
		{
			_TotalForm = new TotalForm();
			_TotalForm.Show();
			ShowEffects();
		}


		/// <summary>
		/// Sets every ability to its maximum and, in the same loop, sums GetAltIP over skills
		/// implementing IIPCost before the refresh and IP recalculation.
		/// </summary>
		private void itemMaxAbilities_Click(object sender, EventArgs e)
		{
			Tormeria.EmuTools.Skills.Character.Character character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;

			int IPOld = 0;

			foreach(int id in character.Skills.GetSkillIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill skill = character.Skills[id];

				if(skill is Tormeria.EmuTools.Skills.Character.AbilityCalculator)
				{
					Tormeria.EmuTools.Skills.Character.AbilityCalculator ability = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)skill;
					ability.DataManipulator().SetMax();
				}

				if(skill is Tormeria.EmuTools.Skills.Character.IIPCost)
				{
					IPOld += ((Tormeria.EmuTools.Skills.Character.IIPCost)skill).GetAltIP();
				}
			}

			character.RefreshSkills();
			character.RecalcAllIP();	

			int IPNew = character.TotalIP - IPOld;

			ShowEffects();
		}

		/// <summary>
		/// Sets every ability to its minimum, then refreshes skills and the effects display.
		/// </summary>
		private void itemMinAbilities_Click(object sender, EventArgs e)
		{
			Tormeria.EmuTools.Skills.Character.Character character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;

			foreach(int id in character.Skills.GetSkillIDs())
			{
				Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkill skill = character.Skills[id];

				if(skill is Tormeria.EmuTools.Skills.Character.AbilityCalculator)
				{
					Tormeria.EmuTools.Skills.Character.AbilityCalculator ability = (Tormeria.EmuTools.Skills.Character.AbilityCalculator)skill;
					ability.DataManipulator().SetMin();
				}
			}

			character.RefreshSkills();

			ShowEffects();
		}

		/// <summary>
		/// Walks MySkills by index, casting each entry to SkillItem and the matching character
		/// skill to SkillCalculator, and sets that skill to its maximum.
		/// </summary>
		private void itemMaxMySkills_Click(object sender, EventArgs e)
		{
			Tormeria.EmuTools.Skills.Character.Character character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;

			for(int counter = 0; counter < skillsViewer.MySkills.Count; counter++)
			{
				Tormeria.EmuTools.Skills.Item.SkillItem skill = (Tormeria.EmuTools.Skills.Item.SkillItem)skillsViewer.MySkills.GetByIndex(counter);
				((Tormeria.EmuTools.Skills.Character.SkillCalculator)this.SkillEmulator.Character.Skills[skill.ID]).DataManipulator().SetMax();
			}
			character.RefreshSkills();
			
			ShowEffects();
		}

		/// <summary>
		/// Same walk over MySkills, setting each chosen skill to its minimum.
		/// </summary>
		private void itemMinMySkills_Click(object sender, EventArgs e)
		{
			Tormeria.EmuTools.Skills.Character.Character character = (Tormeria.EmuTools.Skills.Character.Character)this.SkillEmulator.Character;

			for(int counter = 0; counter < skillsViewer.MySkills.Count; counter++)
			{
				Tormeria.EmuTools.Skills.Item.SkillItem skill = (Tormeria.EmuTools.Skills.Item.SkillItem)skillsViewer.MySkills.GetByIndex(counter);
				((Tormeria.EmuTools.Skills.Character.SkillCalculator)this.SkillEmulator.Character.Skills[skill.ID]).DataManipulator().SetMin();
			}
			character.RefreshSkills();

			ShowEffects();
		}


		private void itemClear_Click(object sender, EventArgs e)
		{
			Clear();
		}

		#endregion
	}
}
