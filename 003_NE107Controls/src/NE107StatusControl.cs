/*
 * Shows a device's NE107 status as a tree, with a detail pane for the selected entry. The base
 * class reports each new status through StateChanged. The control marshals that call to the UI
 * thread and keeps the last information set and state. It updates the state line and, on EMPTY or
 * UPDATED, rebuilds the tree. Each node carries a dotted ID tag, and selecting a node turns that
 * tag back into category, group and event from the stored set to fill the symbol, header and
 * description. SetLanguage re-runs the translator and replays all of this. NestingGroupBox is a
 * separate group box that can defer its size-change handling.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using JALDETO.GUI;
using IKS.DTM;
using IKS.DTM.PrivateFunctions;
using NE107Communication;
using NE107Info;
using Language;

namespace NE107Controls
{
	public class NE107StatusControl : NE107Communication.NE107CommControl
	{
		#region states and status

		/// <summary>
		/// Loaded with the NE107 dictionary; every label, node text and description in this control
		/// is translated through it.
		/// </summary>
		protected CJaldetoPrivateGUITranslator m_translator;
		/// <summary>
		/// The last state and information set are kept so SetLanguage and the selection handler can
		/// redraw without new data; the set stays null until the first StateChanged.
		/// </summary>
		private StatusState m_lastStatusState;
		private InformationSet m_lastStatusInfo = null;

		/// <summary>
		/// Root folder for the background image and for each category's symbol file.
		/// </summary>
		private string m_appPath;

		// Bold fonts of the two rich edits, made once and disposed with the control.
		private Font m_categoryBoldFont = new Font("Arial", 10.0f, FontStyle.Bold);
		/// <summary>
		/// Created on first selection from the description box's current font, then reused.
		/// </summary>
		private Font m_descriptionBoldFont;


		#endregion

		#region controls

		private System.Windows.Forms.PictureBox		m_categoryPictureBox;
		private System.Windows.Forms.RichTextBox	m_descriptionRichEdit;
		private System.Windows.Forms.RichTextBox	m_categoryRichEdit;
		private System.Windows.Forms.Button			m_readFromDeviceButton;
		private System.Windows.Forms.Label			m_currentStatusLabel;
		private System.Windows.Forms.Label			m_detailedInfoLabel;
		private System.Windows.Forms.Label			m_stateLabel;
		private System.Windows.Forms.Label			m_mappingHintLabel;
		private System.Windows.Forms.TreeView		m_statusTreeView;
		private System.Windows.Forms.PictureBox		m_categoryBorderPictureBox;
		private System.ComponentModel.Container		components;

		#endregion


		#region custom constructors

		/// <summary>
		/// Builds only the designer layout: no translator, colors, background image or tree
		/// handlers are set up.
		/// </summary>
		public NE107StatusControl()
		{
			InitializeComponent();
		}

		public NE107StatusControl(ICommStateMachine a_csm, IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_csm, a_args, a_env, 0)
		{
			InitializeComponent();

			#region set "market-colors"

			//set color of all content fields
			m_categoryPictureBox.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;
			m_descriptionRichEdit.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;
			m_categoryRichEdit.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;

			m_currentStatusLabel.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;
			m_detailedInfoLabel.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;
			m_stateLabel.BackColor					= CStyleGuideColors.COLOR_BACK_APP_AREA;
			m_mappingHintLabel.BackColor			= CStyleGuideColors.COLOR_BACK_APP_AREA;
			#endregion

			// The border picture box shows a fixed background from the Resources folder; the
			// category symbol sits in the child picture box drawn on top of it.
			m_appPath			= a_env.AppPath;
			string background	= Path.Combine(m_appPath, "Resources", "NE107_Background.png");
			m_categoryBorderPictureBox.Image = Image.FromFile(background);


			try
			{
				// Translator for custom GUI components:
				m_translator = new CJaldetoPrivateGUITranslator(a_env, @"DTMDataModel", false);
				m_translator.AddDictionaryFile (Constants.NE107_DICTIONARY);
				m_translator.RunTranslation(a_env.Language);

				// Node image indices are the categories' iconIndex values into the image list
				// inherited from the base class.
				m_statusTreeView.ImageList				= m_imageList;
				m_statusTreeView.AfterSelect			+= new TreeViewEventHandler(StatusTreeView_AfterSelect);
				m_statusTreeView.SizeChanged			+= new EventHandler(StatusTreeView_SizeChanged);

				this.SetLanguage(base.AppEnvironment.Language);
			}
			catch(Exception exc)
			{
				// Setup errors are shown to the user through the shared message method instead of
				// leaving the constructor.
				Methods.CNE107Methods.ShowExceptionMessage(exc, MethodBase.GetCurrentMethod(), a_env);
			}
		}
		#endregion



		#region own functions

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The two bold fonts are released only on an explicit dispose, together with the
			// designer components.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
				m_categoryBoldFont.Dispose();
				if (m_descriptionBoldFont != null)
					m_descriptionBoldFont.Dispose();
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// May be called off the UI thread; in that case it re-enters itself through a synchronous
		/// Invoke with the same four arguments and returns.
		/// </summary>
		protected override void StateChanged(InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate)
		{
			if (this.InvokeRequired)
			{
				StateChangedEventHandler del = new StateChangedEventHandler(this.StateChanged);
				Object[] args = {a_statusInfo, a_statusState, a_measValueInfo, a_blockCyclicUpdate};
				this.Invoke(del, args);
				return;
			}


			// Stored before the label check, so later replays always use the newest data.
			m_lastStatusInfo	= a_statusInfo;
			m_lastStatusState	= a_statusState;

			// The controls are created in InitializeComponent, which runs after the base
			// constructor, so this skips UI work until they exist.
			if (m_stateLabel != null)
			{
				SetState(a_statusInfo, a_statusState);

				// READING and FAILED only change the state line and keep the previous tree
				// visible.
				switch(a_statusState)
				{
					case StatusState.EMPTY:
					case StatusState.UPDATED:
						BuildStatusTree(a_statusInfo, a_statusState);
						break;
				}
			}
		}

		/// <summary>
		/// Asks the base class for a manual read; the result comes back later through StateChanged.
		/// </summary>
		private void m_readFromDeviceButton_Click(object sender, System.EventArgs e)
		{
			UpdateStatusManually();
		}

		/// <summary>
		/// Category nodes are never created: the top level holds one node per raised group, and
		/// each group node has its raised events as children. Both kinds of node use the owning
		/// category's icon.
		/// </summary>
		public void BuildStatusTree(InformationSet a_statusInfo, StatusState a_statusState)
		{
			m_statusTreeView.BeginUpdate();
			m_statusTreeView.Nodes.Clear();

			ArrayList raisedCategories = a_statusInfo.GetRaisedCategories();

			foreach(Category cat in raisedCategories)
			{
				ArrayList raisedGroups = a_statusInfo.GetRaisedGroups(cat.ID);
				foreach(EventGroup grp in raisedGroups)
				{
					string groupName = Language.Translator.Translate(m_translator, grp.labelRef);
					// A trailing asterisk marks groups whose mapping is not fixed, matching
					// SetTreeNodeLanguage and the hint label.
					if (!grp.mappingFixed)
						groupName += "*";

					TreeNode groupNode;
					// A negative category icon index gives the group node no image (-1).
					if (cat.iconIndex >= 0)
						groupNode = new TreeNode(groupName, cat.iconIndex, cat.iconIndex);
					else
						groupNode = new TreeNode(groupName, -1, -1);

					SetNodeTag(ref groupNode, cat, grp, null);
					m_statusTreeView.Nodes.Add(groupNode);

					ArrayList raisedEvents = a_statusInfo.GetRaisedEvents(grp.ID);
					foreach(Event evt in raisedEvents)
					{
						string eventName	= Language.Translator.Translate(m_translator, evt.labelRef);
						TreeNode eventNode	= new TreeNode(eventName, cat.iconIndex, cat.iconIndex);
						SetNodeTag(ref eventNode, cat, grp, evt);
						groupNode.Nodes.Add(eventNode);
					}
				}
			}

			m_statusTreeView.EndUpdate();

			// Redraws the detail pane for the current selection; the tree has just been rebuilt,
			// so the earlier selection is gone.
			StatusTreeView_AfterSelect(null, null);
		}

		/// <summary>
		/// The read button is disabled only while READING. Any state not listed blanks the label
		/// and leaves its color and the button unchanged.
		/// </summary>
		private void SetState(InformationSet a_statusInfo, StatusState a_statusState)
		{
			switch(a_statusState)
			{
				case StatusState.READING:
					m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_STATE_READING);
					m_stateLabel.ForeColor = Color.Black;
					m_readFromDeviceButton.Enabled = false;
					break;

				case StatusState.FAILED:
					m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_STATE_FAILED);
					m_stateLabel.ForeColor = Color.Red;
					m_readFromDeviceButton.Enabled = true;
					break;

				case StatusState.UPDATED:
					int eventCount = a_statusInfo.GetRaisedEventCount();
					// The event count is appended directly: a translated prefix and 3 raised
					// events give the prefix followed by "3".
					m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_STATE_UPDATED) + eventCount;
					m_stateLabel.ForeColor = Color.Black;
					m_readFromDeviceButton.Enabled = true;
					break;

				default:
					m_stateLabel.Text = "";
					break;
			}
		}

		/// <summary>
		/// Encodes a node's identity as "category.group.event", for example "2.17.5" for an event
		/// node and "2.17" for a group node; parts after the first null argument are left out.
		/// </summary>
		private void SetNodeTag(ref TreeNode a_node, Category a_cat, EventGroup a_grp, Event a_evt)
		{
			if (a_node == null)
				return;

			string tag = "";
			if (a_cat != null)
			{
				tag += a_cat.ID.ToString();

				if (a_grp != null)
				{
					tag += "." + a_grp.ID.ToString();

					if (a_evt != null)
					{
						tag += "." + a_evt.ID.ToString();
					}
				}
			}

			a_node.Tag = tag;
		}

		/// <summary>
		/// Reverses SetNodeTag by looking each ID up in the given information set. Tree nodes are
		/// always resolved against the last stored set.
		/// </summary>
		private void ResolveNodeTag(InformationSet a_statusInfo, TreeNode a_node, out Category a_cat, out EventGroup a_grp, out Event a_evt)
		{
			a_cat = null;
			a_grp = null;
			a_evt = null;

			if (a_node == null || a_statusInfo == null)
				return;

			string tag = (string)a_node.Tag;
			string strSeparators = ".";
			// Tags written by BuildStatusTree always begin with a category ID, so the first token
			// is numeric; Convert.ToUInt64 throws on anything that isn't.
			string[] tokens = tag.Split(strSeparators.ToCharArray(), 3); //splitcount: in 2 teilen splitten, also max 3 Felder!!!

			if (tokens.Length > 0)
			{
				ulong catID = Convert.ToUInt64(tokens[0]);
				a_cat = a_statusInfo.GetCategory(catID);

				if (tokens.Length > 1)
				{
					ulong grpID = Convert.ToUInt64(tokens[1]);
					a_grp = a_statusInfo.GetEventGroup(grpID);

					if (tokens.Length > 2)
					{
						ulong evtID = Convert.ToUInt64(tokens[2]);
						// The event lookup needs both the group ID and the event ID.
						a_evt = a_statusInfo.GetEvent(grpID, evtID);
					}
				}
			}
		}

		/// <summary>
		/// Returns the most specific entry the tag resolves to: event, then group, then category,
		/// and null when nothing resolves.
		/// </summary>
		private Entry GetNodeEntry(InformationSet a_statusInfo, TreeNode node)
		{
			Category		cat;
			EventGroup		grp;
			Event			evt;
			ResolveNodeTag(a_statusInfo, node, out cat, out grp, out evt);

			if (evt != null)
				return evt;
			else if (grp != null)
				return grp;
			else
				return cat;
		}

		/// <summary>
		/// Walks the tree recursively and renames each node from its resolved entry, adding the
		/// asterisk again for group nodes.
		/// </summary>
		public void SetTreeNodeLanguage(TreeNodeCollection a_nodes)
		{
			foreach(TreeNode node in a_nodes)
			{
				Entry		entry		= GetNodeEntry(m_lastStatusInfo, node);
				string		name		= Language.Translator.Translate(m_translator, entry.labelRef);

				if (entry.entryType == EntryType.Group)
				{
					EventGroup  grp = (EventGroup)entry;

					if (!grp.mappingFixed)
							name += "*";
				}
				
				node.Text = name;

				SetTreeNodeLanguage(node.Nodes);
			}
		}


		#endregion

		#region ICommunicationEvents interface implementation

		/// <summary>
		/// Order matters here: the translator is reloaded before anything is translated. After the
		/// nodes and fixed labels, the detail pane is redrawn and StateChanged replays the last
		/// state, which also rebuilds the tree for EMPTY or UPDATED.
		/// </summary>
		public override void SetLanguage(String a_strLanguage)
		{
			base.SetLanguage(a_strLanguage);
			
			m_translator.RunTranslation(a_strLanguage);

			//do translation:
			this.SetTreeNodeLanguage(m_statusTreeView.Nodes);

			m_currentStatusLabel.Text			= Language.Translator.Translate(m_translator, Constants.TEXTREF_CURRENTSTATUS);
			m_detailedInfoLabel.Text			= Language.Translator.Translate(m_translator, Constants.TEXTREF_DETAILEDINFO);

			m_readFromDeviceButton.Text			= Language.Translator.Translate(m_translator, Constants.TEXTREF_READFROMDEVICE);

			this.StatusTreeView_AfterSelect(null, null);
			this.StateChanged(m_lastStatusInfo, m_lastStatusState, null, false);
		}

		#endregion

		#region event handler functions

		/// <summary>
		/// Also called directly with null arguments; it reads the tree's SelectedNode itself. With
		/// no selection the pane is cleared and the symbol is hidden.
		/// </summary>
		protected void StatusTreeView_AfterSelect(Object sender, TreeViewEventArgs e)
		{
			string langText;

			//get selected node and detect level
			TreeNode selNode = m_statusTreeView.SelectedNode;
			Category	cat;
			EventGroup	grp;
			Event		evt;
			ResolveNodeTag(m_lastStatusInfo, selNode, out cat, out grp, out evt);

			//if top level, set picture
			try
			{
				// The symbol is shown only when the category names a symbol file, resolved
				// relative to the application path.
				if (cat != null && cat.symbolName.Length > 0)
				{
					m_categoryBorderPictureBox.Visible	= true;
					m_categoryPictureBox.Visible		= true;
					// The previous image is disposed only after the new one is assigned, so the
					// picture box never holds a disposed image.
					Image oldImage						= m_categoryPictureBox.Image;
					m_categoryPictureBox.Image			= Image.FromFile(Path.Combine(m_appPath, cat.symbolName));
					if (oldImage != null)
						oldImage.Dispose();

					// The header moves 10 pixels right of the symbol frame, or back to the frame's
					// left edge when the frame is hidden.
					m_categoryRichEdit.Left	= m_categoryBorderPictureBox.Right + 10;
				}
				else
				{
					m_categoryBorderPictureBox.Visible	= false;
					m_categoryPictureBox.Visible		= false;

					m_categoryRichEdit.Left	= m_categoryBorderPictureBox.Left;
				}

				// The current selection font is taken as the normal font before the text is
				// cleared; the bold lines switch to the stored bold font and back.
				Font   stdFont  = m_categoryRichEdit.SelectionFont;
				Font   boldFont = m_categoryBoldFont;

				m_categoryRichEdit.Text = "";

				if (cat != null)
				{
					langText = Language.Translator.Translate(m_translator, cat.labelRef);
					m_categoryRichEdit.SelectionFont = boldFont;
					// First header line: "category label - letter symbol"; the second line is the
					// group, plus " --> event" when an event is selected.
					m_categoryRichEdit.AppendText(langText + " - " + cat.letterSymbol + Environment.NewLine);

					m_categoryRichEdit.SelectionFont = stdFont;
					m_detailedInfoLabel.Visible	= true;
				}
				else
				{
					m_detailedInfoLabel.Visible	= false;
				}

				string tmp	= "";
				if (grp != null)
				{
					langText = Language.Translator.Translate(m_translator, grp.labelRef);
					tmp += langText;

					if (evt != null)
					{
						langText = Language.Translator.Translate(m_translator, evt.labelRef);
						tmp += " --> " + langText;
					}
				}
				m_categoryRichEdit.AppendText(tmp);



				//description field:
				langText  = "";
				m_descriptionRichEdit.Text = "";

				//set standard/bold font:
				stdFont  = m_descriptionRichEdit.SelectionFont;
				if (m_descriptionBoldFont == null)
					m_descriptionBoldFont = new Font(stdFont, FontStyle.Bold);
				boldFont = m_descriptionBoldFont;



				// A group description appears only when a group node itself is selected. An event
				// node shows its own description and then its measures. Any text that translates
				// to empty is skipped along with its heading.
				if (evt == null && grp != null)
				{
					string desc = Language.Translator.Translate(m_translator, grp.descriptionRef);
					if (desc.Length > 0)
					{
						langText = Language.Translator.Translate(m_translator, Constants.TEXTREF_GROUPDESC) + Environment.NewLine;

						m_descriptionRichEdit.SelectionFont = boldFont;
						m_descriptionRichEdit.AppendText	(langText);

						m_descriptionRichEdit.SelectionFont = stdFont;
						m_descriptionRichEdit.AppendText	(desc);
					}
				}

				if (evt != null)
				{
					string desc = Language.Translator.Translate(m_translator, evt.descriptionRef);
					if (desc.Length > 0)
					{
						langText = Language.Translator.Translate(m_translator, Constants.TEXTREF_EVENTDESC) + Environment.NewLine;

						m_descriptionRichEdit.SelectionFont = boldFont;
						m_descriptionRichEdit.AppendText	(langText);

						m_descriptionRichEdit.SelectionFont = stdFont;
						m_descriptionRichEdit.AppendText	(desc);
					}


					string meas = Language.Translator.Translate(m_translator, evt.measuresRef);
					if (meas.Length > 0)
					{
						// Two line breaks put a blank line between the description and the
						// measures heading.
						langText = Environment.NewLine + Environment.NewLine + Language.Translator.Translate(m_translator, Constants.TEXTREF_EVENTMEAS) + Environment.NewLine;

						m_descriptionRichEdit.SelectionFont = boldFont;
						m_descriptionRichEdit.AppendText	(langText);

						m_descriptionRichEdit.SelectionFont = stdFont;
						m_descriptionRichEdit.AppendText	(meas);
					}
				}



				// The mapping hint shows for a selected group or event whose group mapping is not
				// fixed.
				if (grp != null)
				{
					if (grp.mappingFixed == false)
					{
						m_mappingHintLabel.Text		= Language.Translator.Translate(m_translator, Constants.TEXTREF_GROUPMAPPINGHINT);
						m_mappingHintLabel.Visible	= true;
					}
					else
					{
						m_mappingHintLabel.Visible	= false;
					}
				}
				else
				{
					m_mappingHintLabel.Visible	= false;
				}
			}
			catch(Exception exc)
			{
				Methods.CNE107Methods.ShowExceptionMessage(exc, MethodBase.GetCurrentMethod(), null);
			}
		}


		protected void StatusTreeView_SizeChanged(System.Object sender, System.EventArgs e)
		{
			//do not resize when not shown yet...(edmcomponent issues)
			if (this.Parent == null)
				return;

			//turn on vertical anchoring; set height
			if ((m_statusTreeView.Anchor & AnchorStyles.Bottom) == 0)
			{
				// Once Bottom is part of the anchor, later size changes skip this block.
				m_statusTreeView.Anchor	|= AnchorStyles.Bottom;

				m_statusTreeView.Width	= m_categoryPictureBox.Left - m_statusTreeView.Left - 20;
				m_statusTreeView.Height	= m_descriptionRichEdit.Bottom - m_statusTreeView.Top;
			}
		}
		#endregion

		#region Designer generated code

		/// <summary>
		/// The category picture box is added inside the border picture box, so its location (2, 2)
		/// is relative to that frame.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_currentStatusLabel = new System.Windows.Forms.Label();
			this.m_detailedInfoLabel = new System.Windows.Forms.Label();
			this.m_categoryPictureBox = new System.Windows.Forms.PictureBox();
			this.m_descriptionRichEdit = new System.Windows.Forms.RichTextBox();
			this.m_categoryRichEdit = new System.Windows.Forms.RichTextBox();
			this.m_readFromDeviceButton = new System.Windows.Forms.Button();
			this.m_stateLabel = new System.Windows.Forms.Label();
			this.m_mappingHintLabel = new System.Windows.Forms.Label();
			this.m_statusTreeView = new System.Windows.Forms.TreeView();
			this.m_categoryBorderPictureBox = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.m_categoryPictureBox)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_categoryBorderPictureBox)).BeginInit();
			this.m_categoryBorderPictureBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_currentStatusLabel
			// 
			this.m_currentStatusLabel.Location = new System.Drawing.Point(8, 8);
			this.m_currentStatusLabel.Name = "m_currentStatusLabel";
			this.m_currentStatusLabel.Size = new System.Drawing.Size(318, 16);
			this.m_currentStatusLabel.TabIndex = 1;
			this.m_currentStatusLabel.Text = "Current status display";
			// 
			// m_detailedInfoLabel
			// 
			this.m_detailedInfoLabel.Location = new System.Drawing.Point(334, 8);
			this.m_detailedInfoLabel.Name = "m_detailedInfoLabel";
			this.m_detailedInfoLabel.Size = new System.Drawing.Size(322, 16);
			this.m_detailedInfoLabel.TabIndex = 3;
			this.m_detailedInfoLabel.Text = "Detailed information for selected status";
			this.m_detailedInfoLabel.Visible = false;
			// 
			// m_categoryPictureBox
			// 
			this.m_categoryPictureBox.BackColor = System.Drawing.SystemColors.Control;
			this.m_categoryPictureBox.Location = new System.Drawing.Point(2, 2);
			this.m_categoryPictureBox.Name = "m_categoryPictureBox";
			this.m_categoryPictureBox.Size = new System.Drawing.Size(30, 30);
			this.m_categoryPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.m_categoryPictureBox.TabIndex = 4;
			this.m_categoryPictureBox.TabStop = false;
			// 
			// m_descriptionRichEdit
			// 
			this.m_descriptionRichEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_descriptionRichEdit.BackColor = System.Drawing.SystemColors.Window;
			this.m_descriptionRichEdit.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.m_descriptionRichEdit.Location = new System.Drawing.Point(334, 128);
			this.m_descriptionRichEdit.Name = "m_descriptionRichEdit";
			this.m_descriptionRichEdit.ReadOnly = true;
			this.m_descriptionRichEdit.Size = new System.Drawing.Size(365, 163);
			this.m_descriptionRichEdit.TabIndex = 9;
			this.m_descriptionRichEdit.Text = "";
			// 
			// m_categoryRichEdit
			// 
			this.m_categoryRichEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_categoryRichEdit.BackColor = System.Drawing.SystemColors.Window;
			this.m_categoryRichEdit.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.m_categoryRichEdit.Location = new System.Drawing.Point(430, 56);
			this.m_categoryRichEdit.Name = "m_categoryRichEdit";
			this.m_categoryRichEdit.ReadOnly = true;
			this.m_categoryRichEdit.Size = new System.Drawing.Size(269, 56);
			this.m_categoryRichEdit.TabIndex = 10;
			this.m_categoryRichEdit.Text = "";
			// 
			// m_readFromDeviceButton
			// 
			this.m_readFromDeviceButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.m_readFromDeviceButton.Location = new System.Drawing.Point(8, 323);
			this.m_readFromDeviceButton.Name = "m_readFromDeviceButton";
			this.m_readFromDeviceButton.Size = new System.Drawing.Size(144, 23);
			this.m_readFromDeviceButton.TabIndex = 11;
			this.m_readFromDeviceButton.Text = "Read from device";
			this.m_readFromDeviceButton.Click += new System.EventHandler(this.m_readFromDeviceButton_Click);
			// 
			// m_stateLabel
			// 
			this.m_stateLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.m_stateLabel.BackColor = System.Drawing.SystemColors.Window;
			this.m_stateLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.m_stateLabel.Location = new System.Drawing.Point(8, 299);
			this.m_stateLabel.Name = "m_stateLabel";
			this.m_stateLabel.Size = new System.Drawing.Size(310, 16);
			this.m_stateLabel.TabIndex = 12;
			// 
			// m_mappingHintLabel
			// 
			this.m_mappingHintLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_mappingHintLabel.BackColor = System.Drawing.SystemColors.Window;
			this.m_mappingHintLabel.Location = new System.Drawing.Point(334, 299);
			this.m_mappingHintLabel.Name = "m_mappingHintLabel";
			this.m_mappingHintLabel.Size = new System.Drawing.Size(365, 48);
			this.m_mappingHintLabel.TabIndex = 13;
			// 
			// m_statusTreeView
			// 
			this.m_statusTreeView.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left)));
			this.m_statusTreeView.Location = new System.Drawing.Point(8, 27);
			this.m_statusTreeView.Name = "m_statusTreeView";
			this.m_statusTreeView.Size = new System.Drawing.Size(310, 264);
			this.m_statusTreeView.TabIndex = 14;
			// 
			// m_categoryBorderPictureBox
			// 
			this.m_categoryBorderPictureBox.Controls.Add(this.m_categoryPictureBox);
			this.m_categoryBorderPictureBox.Location = new System.Drawing.Point(351, 53);
			this.m_categoryBorderPictureBox.Name = "m_categoryBorderPictureBox";
			this.m_categoryBorderPictureBox.Size = new System.Drawing.Size(36, 36);
			this.m_categoryBorderPictureBox.TabIndex = 15;
			this.m_categoryBorderPictureBox.TabStop = false;
			// 
			// NE107StatusControl
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.AutoScroll = true;
			this.Controls.Add(this.m_categoryBorderPictureBox);
			this.Controls.Add(this.m_statusTreeView);
			this.Controls.Add(this.m_mappingHintLabel);
			this.Controls.Add(this.m_stateLabel);
			this.Controls.Add(this.m_readFromDeviceButton);
			this.Controls.Add(this.m_categoryRichEdit);
			this.Controls.Add(this.m_descriptionRichEdit);
			this.Controls.Add(this.m_detailedInfoLabel);
			this.Controls.Add(this.m_currentStatusLabel);
			this.Name = "NE107StatusControl";
			this.Size = new System.Drawing.Size(715, 355);
			((System.ComponentModel.ISupportInitialize)(this.m_categoryPictureBox)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_categoryBorderPictureBox)).EndInit();
			this.m_categoryBorderPictureBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion
	}


	/// <summary>
	/// A group box that, with NestingBugWorkaround set, queues its size-change handling through
	/// BeginInvoke instead of running it at once.
	/// </summary>
	public class NestingGroupBox : System.Windows.Forms.GroupBox
	{
		private bool	nestingBugWorkaround	= false;

		/// <summary>
		/// The custom callback runs only on the deferred path, after the base size-change handling.
		/// </summary>
		private event MethodInvoker	customSizeChangedEvent;
		public MethodInvoker	CustomSizeChangedEvent
		{
			get { return customSizeChangedEvent;	}
			set { customSizeChangedEvent = value;	}
		}

		public bool NestingBugWorkaround
		{
			get { return nestingBugWorkaround; }
			set { nestingBugWorkaround = value; }
		}
 
		protected override void OnSizeChanged(System.EventArgs e)
		{
			if (nestingBugWorkaround == false)
			{
				base.OnSizeChanged(e);
			}
			else
			{
				// Reading Handle creates the window handle if none exists yet; nothing is queued
				// unless its value is positive.
				if (this.Handle.ToInt32() > 0)
				{
					AsyncOnSizeChangedHandler del = new AsyncOnSizeChangedHandler(this.AsyncOnSizeChanged);
					Object[] args = {e};
					// BeginInvoke returns immediately, so the base handling and the SizeChanged
					// event run after the current message is processed.
					BeginInvoke(del, args);
				}
			}
		}

		private delegate void AsyncOnSizeChangedHandler(System.EventArgs e);

		/// <summary>
		/// Runs the base handling and the custom callback together; calling it directly runs both
		/// synchronously.
		/// </summary>
		public void AsyncOnSizeChanged(System.EventArgs e)
		{
			//call base method
			base.OnSizeChanged(e);
			
			//call custom method
			if (customSizeChangedEvent != null)
				customSizeChangedEvent();
		}
	}
}
