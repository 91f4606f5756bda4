// Stand-ins for the NE107 status libraries (NE107Info, NE107Communication, Language): the status
// information set, the communication control base and a state machine that reads the device's
// diagnosis from a file each time the status is read. File form, one entry a line, fields split
// by '|', lines starting with '#' ignored:
//   category|ID|letter|icon index|symbol file (in the DTM's folder)|label
//   group|ID|category ID|fixed or free (mapping)|label|description
//   event|ID|group ID|raised or not|label|description|measures
// Labels, descriptions and measures are text references that the translator looks up.
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;
using JALDETO.GUI;
using NE107Info;

namespace NE107Info
{
	public enum EntryType { Category, Group, Event }

	/// <summary>NONE (the default) is the state before any read.</summary>
	public enum StatusState { NONE, READING, UPDATED, EMPTY, FAILED }

	public class MeasurementValueInfo { }

	public class Entry
	{
		public ulong ID;
		public EntryType entryType;
		public string labelRef = "";
	}

	public class Category : Entry
	{
		public string letterSymbol = "";
		public int iconIndex = -1;
		public string symbolName = "";
		public Category() { entryType = EntryType.Category; }
	}

	public class EventGroup : Entry
	{
		public ulong categoryID;
		public bool mappingFixed;
		public string descriptionRef = "";
		public EventGroup() { entryType = EntryType.Group; }
	}

	public class Event : Entry
	{
		public ulong groupID;
		public bool raised;
		public string descriptionRef = "";
		public string measuresRef = "";
		public Event() { entryType = EntryType.Event; }
	}

	/// <summary>A status read: a group is raised where one of its events is, a category where one of its groups is.</summary>
	public class InformationSet
	{
		public readonly ArrayList Categories = new ArrayList();
		public readonly ArrayList Groups = new ArrayList();
		public readonly ArrayList Events = new ArrayList();

		public Category GetCategory(ulong a_id)
		{
			foreach (Category cat in Categories)
				if (cat.ID == a_id) return cat;
			return null;
		}

		public EventGroup GetEventGroup(ulong a_id)
		{
			foreach (EventGroup grp in Groups)
				if (grp.ID == a_id) return grp;
			return null;
		}

		public Event GetEvent(ulong a_groupID, ulong a_id)
		{
			foreach (Event evt in Events)
				if (evt.groupID == a_groupID && evt.ID == a_id) return evt;
			return null;
		}

		public ArrayList GetRaisedEvents(ulong a_groupID)
		{
			var raised = new ArrayList();
			foreach (Event evt in Events)
				if (evt.groupID == a_groupID && evt.raised) raised.Add(evt);
			return raised;
		}

		public ArrayList GetRaisedGroups(ulong a_categoryID)
		{
			var raised = new ArrayList();
			foreach (EventGroup grp in Groups)
				if (grp.categoryID == a_categoryID && GetRaisedEvents(grp.ID).Count > 0) raised.Add(grp);
			return raised;
		}

		public ArrayList GetRaisedCategories()
		{
			var raised = new ArrayList();
			foreach (Category cat in Categories)
				if (GetRaisedGroups(cat.ID).Count > 0) raised.Add(cat);
			return raised;
		}

		public int GetRaisedEventCount()
		{
			int count = 0;
			foreach (Event evt in Events)
				if (evt.raised) count++;
			return count;
		}
	}
}

namespace NE107Communication
{
	public delegate void StateChangedEventHandler(InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate);

	public interface ICommStateMachine
	{
		event StateChangedEventHandler StateChanged;
		/// <summary>Reads the status now and reports READING, then UPDATED, EMPTY or FAILED.</summary>
		void ReadStatus();
	}

	/// <summary>Reads the diagnosis file (form: see the top of this file) at each ReadStatus.</summary>
	public class CDiagnosisFileStateMachine : ICommStateMachine
	{
		private readonly string m_file;
		private InformationSet m_lastRead;

		public CDiagnosisFileStateMachine(string a_file)
		{
			m_file = a_file;
		}

		public event StateChangedEventHandler StateChanged;

		public void ReadStatus()
		{
			StateChanged(m_lastRead, StatusState.READING, null, false);
			InformationSet info;
			try
			{
				info = Parse(File.ReadAllLines(m_file));
			}
			catch (Exception)
			{
				// A failed read keeps the last information set.
				StateChanged(m_lastRead, StatusState.FAILED, null, false);
				return;
			}
			m_lastRead = info;
			StateChanged(info, info.GetRaisedEventCount() > 0 ? StatusState.UPDATED : StatusState.EMPTY, null, false);
		}

		private static InformationSet Parse(string[] a_lines)
		{
			var info = new InformationSet();
			foreach (string line in a_lines)
			{
				if (line.Trim().Length == 0 || line.StartsWith("#"))
					continue;
				string[] f = line.Split('|');
				for (int i = 0; i < f.Length; i++)
					f[i] = f[i].Trim();
				switch (f[0])
				{
					case "category":
						info.Categories.Add(new Category { ID = ulong.Parse(f[1]), letterSymbol = f[2], iconIndex = int.Parse(f[3]), symbolName = f[4], labelRef = f[5] });
						break;
					case "group":
						info.Groups.Add(new EventGroup { ID = ulong.Parse(f[1]), categoryID = ulong.Parse(f[2]), mappingFixed = f[3] == "fixed", labelRef = f[4], descriptionRef = f[5] });
						break;
					case "event":
						info.Events.Add(new Event { ID = ulong.Parse(f[1]), groupID = ulong.Parse(f[2]), raised = f[3] == "raised", labelRef = f[4], descriptionRef = f[5], measuresRef = f[6] });
						break;
					default:
						throw new FormatException("Unknown entry: " + line);
				}
			}
			return info;
		}
	}

	/// <summary>The base of a status control: forwards what its state machine reports to StateChanged.</summary>
	public class NE107CommControl : UserControl
	{
		/// <summary>One blank placeholder icon for each of the four NE107 categories.</summary>
		protected ImageList m_imageList = new ImageList();
		private readonly ICommStateMachine m_csm;

		public NE107CommControl() { }

		/// <param name="a_cycleTime">Kept for the signature; the stand-in reads only on request.</param>
		public NE107CommControl(ICommStateMachine a_csm, IFunctionArgument[] a_args, IAppEnvironment a_env, int a_cycleTime)
		{
			m_csm = a_csm;
			AppEnvironment = a_env;
			for (int i = 0; i < 4; i++)
				m_imageList.Images.Add(new Bitmap(16, 16));
			m_csm.StateChanged += StateChanged;
		}

		public IAppEnvironment AppEnvironment { get; private set; }

		public virtual void SetLanguage(string a_strLanguage) { }

		protected virtual void StateChanged(InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate) { }

		public void UpdateStatusManually()
		{
			m_csm.ReadStatus();
		}
	}
}

namespace Language
{
	public static class Translator
	{
		/// <summary>"" for an empty reference, else the translator's entry.</summary>
		public static string Translate(CJaldetoPrivateGUITranslator a_translator, string a_textRef)
		{
			return string.IsNullOrEmpty(a_textRef) ? "" : a_translator.GetEntry(a_textRef);
		}
	}
}
