/*
 * Drives a nano picker form. When the form loads, it fills a tree with each profession and its
 * nanos and records a lookup key for each nano name. Selecting a nano leaf shows how it is cast
 * and whether it has an NCU checkbox. It then computes the effects, requirements and NCU for the
 * current target flag and shows them. Toggling the checkbox flips that flag and recomputes the
 * same three values. CreateAOBuff turns either the last computed values, or a freshly computed
 * nano and target, into an AOBuff.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Tormeria.EmuTools.Data.Nano;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
namespace Tormeria.EmuTools.CustomBuffs
{
	public class NanoController
	{
		private DataItemLookup _NanoData;
		public NanoData _NanoItem = null;
		static internal AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();
		private ProfNanoForm Form;
		private string NanoPath;
		/// <summary>
		/// Maps each nano name to its MinQL as a string, and treeView1_AfterSelect passes that
		/// string to FindItem. Only the first entry for a name is kept.
		/// </summary>
		private Hashtable NanoIDs = new Hashtable();
		/// <summary>
		/// True gives Target 1 and false gives 0. Each selection resets it to true; the NCU
		/// checkbox and the second CreateAOBuff overload can change it.
		/// </summary>
		private bool _Target = true;

		/// <summary>
		/// Each entry becomes one top-level tree node, in this order.
		/// </summary>
		private string[] professions = new String[]{"Generic", "Adventurer", "Agent", "Bureaucrat", "Doctor", "Enforcer", "Engineer", "Fixer", "Keeper", "Martial Artist", "Meta-Physicist", "Nano-Technician", "Shade", "Soldier", "Trader"};

		internal NanoData nano = null;
		public IEffects Effects = null;
		public IRequirements Requirements = null;

		public NanoController(ProfNanoForm form, string nanoPath, IDataItemLookup nanoData)
		{
			Form = form;
			_NanoData = (DataItemLookup)nanoData;
			NanoPath = nanoPath;
			if (Form!=null)
				Form.Load += new System.EventHandler(Form_Load);
		}

		public NanoController()
		{
		}

		private void Form_Load(object sender, EventArgs e)
		{
			// Clearing first lets a repeated Load rebuild the name map from scratch.
			NanoIDs.Clear();
			foreach(string p in professions)
			{
				TreeNode prof = new TreeNode(p);
				IIndexItems items = _NanoData.IndexItems;
				// The profession must be set before Load("All") so that Slots["All"] holds that
				// profession's nanos. Only group 0 of the slot is read.
				items.Profesion = p;
				items.Load("All");
				IIndexItemSlot slot = items.Slots["All"];
				IIndexItemGroup group = slot[0];
				for(int nNano = 0; nNano < group.Count; nNano ++)
				{
					IIndexItem nano = group[nNano];
					// A name listed under several professions keeps the MinQL from the first one,
					// though every profession still gets its own tree node.
					if (!NanoIDs.ContainsKey(nano.Name))
						NanoIDs.Add(nano.Name, nano.MinQL.ToString());
					prof.Nodes.Add(new TreeNode(nano.Name));
				}
				Form.treeView1.Nodes.Add(prof);
			}
			Form.treeView1.AfterSelect+=new TreeViewEventHandler(treeView1_AfterSelect);
		}
		public int Target
		{
			get
			{
				return (_Target?1:0);
			}
		}
		private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
		{
			if (Form.treeView1.SelectedNode != null)
			{
				// Nodes with children are profession headers, so selecting one disables the nano
				// details group.
				if (Form.treeView1.SelectedNode.Nodes.Count > 0)
				{
					Form.grpNano.Enabled = false;
					Form.grpNano.Text = String.Empty;
				}
				else
				{
					NanoData nano = (NanoData)_NanoData.FindItem(NanoIDs[Form.treeView1.SelectedNode.Text].ToString());
					Form.grpNano.Enabled = true;
					Form.grpNano.Text = Form.treeView1.SelectedNode.Text;
					NanoWrapper wrapper = new NanoWrapper(nano);
					// Each selection hides and checks the box and resets _Target, so the last
					// nano's target choice never carries over. The branches below show the box
					// again where it applies.
					Form.chkNCU.Visible=false;
					Form.chkNCU.Checked = true;
					_Target = true;
					// The first test that matches decides the message, so the order of these
					// checks matters.
					if (wrapper.IsCastableOnPerson())
					{
						Form.lblInfo.Text = "This nano can be cast on self and others.";
					}
					else if(wrapper.IsSelfOnly())
					{
						Form.lblInfo.Text = "This nano is self only effect";
					}
					else if(wrapper.AreaCastAll())
					{
						Form.lblInfo.Text = "This nano is an area effect";
						if (wrapper.HasCastableNCU())
							Form.chkNCU.Visible = true;
					}
					else if(wrapper.TeamCastAll())
					{
						Form.lblInfo.Text = "This nano is a team effect";
						if (wrapper.HasCastableNCU())
							Form.chkNCU.Visible = true;
					}
					else if(wrapper.TeamCastNotSelf())
					{
						Form.lblInfo.Text = "This nano is a team nano that does not effect the caster";
						if (wrapper.HasCastableNCU())
							Form.chkNCU.Visible = true;
					}
					else if(wrapper.AreaCastNotSelf())
					{
						Form.lblInfo.Text = "This nano is a area nano that does not effect the caster";
						if (wrapper.HasCastableNCU())
							Form.chkNCU.Visible = true;
					}
					else if(wrapper.HostileArea())
					{
						Form.lblInfo.Text = "This nano is a hostile area debuff";
						Form.chkNCU.Visible = true;
					}
					else if(wrapper.SelfAndTarget())
					{
						Form.lblInfo.Text = "This nano has a caster and target effects";
						Form.chkNCU.Visible = true;
					}
					else if(wrapper.SelfAndTeam())
					{
						Form.lblInfo.Text = "This nano has a caster and team effect";
						Form.chkNCU.Visible = true;
					}
					else
					{
						// Returning here skips updating _NanoItem and the summaries, so the
						// previous nano's values stay on screen.
						Form.lblInfo.Text = "Error in data file";
						return;
					}
					_NanoItem = nano;
					SetEffects();
					SetRequirements();
					SetNCU();
					// Removing before adding keeps exactly one handler, however many times nanos
					// are selected.
					Form.chkNCU.CheckStateChanged-=new EventHandler(chkNCU_CheckStateChanged);
					Form.chkNCU.CheckStateChanged+=new EventHandler(chkNCU_CheckStateChanged);
				}
			}
		}

		private void SetEffects()
		{
			Form.effectsSummary1.SkillItemCollection = CustomBuffPage.skillEmulator.Skills;
			Form.effectsSummary1.Effects = CalcEffects();
		}

		private IEffects CalcEffects()
		{
			NanoWrapper wrapper = new NanoWrapper(_NanoItem);
			// The result is cached in Effects, which the parameterless CreateAOBuff reads.
			Effects = wrapper.GetEffects(_Target);
			return Effects;
		}

		private void SetRequirements()
		{
			Form.requirementsSummary1.Requirements = CalcRequirements();
		}
		private IRequirements CalcRequirements()
		{
			Requirements = _NanoItem.ToUse;
			return Requirements;
		}

		private void SetNCU()
		{
			Form.effectsSummary1.SkillItemCollection = CustomBuffPage.skillEmulator.Skills;
			Form.lblNCU.Text = CalcNCU().ToString();
		}

		private int CalcNCU()
		{
			NanoWrapper wrapper = new NanoWrapper(_NanoItem);
			return wrapper.GetNCU(_Target);
		}

		internal AOBuff CreateAOBuff()
		{
			// This builds the buff from the values cached by the last successful selection or
			// checkbox change. It needs one of those to have run first.
			return new AOBuff(Effects, Requirements, _NanoItem.Name, _NanoItem.AOID, Target);
		}

		internal AOBuff CreateAOBuff(NanoData nano, int target)
		{
			// Any value other than 1 counts as false.
			_Target = target==1;
			_NanoItem = nano;
			return new AOBuff(CalcEffects(), CalcRequirements(), nano.Name, nano.AOID, Target);
		}

		private void chkNCU_CheckStateChanged(object sender, EventArgs e)
		{
			// A checked box means target on; the three summaries are then recomputed with it.
			_Target = Form.chkNCU.Checked;
			SetEffects();
			SetRequirements();
			SetNCU();
		}

	}
}
