// Stand-ins for the DTM framework's GUI library (JALDETO.GUI, JALDETO.GUI.Controls): the private
// translator, which loads the DTM's dictionaries for real, the page base of the GUI functions,
// which reads and writes its arguments through the environment's device connection, and plain
// label, button and wizard-bar controls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;
using JALDETO.GUI.Controls;

namespace JALDETO.GUI
{
	public static class CStyleGuideColors
	{
		public static readonly Color COLOR_BACK_APP_AREA = Color.White;
	}

	/// <summary>
	/// A dictionary is Dictionaries/&lt;name&gt;.txt in the DTM's folder (name matched without regard to
	/// case), UTF-8, one entry a line: key, tab, English text, tab, German text. A dictionary that
	/// is not there counts as empty.
	/// </summary>
	public class CJaldetoPrivateGUITranslator
	{
		private readonly IAppEnvironment m_env;
		private readonly List<string> m_dictionaries = new List<string>();
		private readonly List<CJaldetoLabel> m_controls = new List<CJaldetoLabel>();
		private Dictionary<string, string> m_entries = new Dictionary<string, string>();

		public CJaldetoPrivateGUITranslator(IAppEnvironment a_env)
		{
			m_env = a_env;
		}

		/// <param name="a_flag">Kept for the signature; the stand-in does not use it.</param>
		public CJaldetoPrivateGUITranslator(IAppEnvironment a_env, string a_dataModelDictionary, bool a_flag) : this(a_env)
		{
			AddDictionaryFile(a_dataModelDictionary);
		}

		public void AddDictionaryFile(string a_name)
		{
			m_dictionaries.Add(a_name);
		}

		public void RegisterCtrl(CJaldetoLabel a_label)
		{
			m_controls.Add(a_label);
		}

		/// <summary>Loads the dictionaries in German for "de", else in English, and re-captions the registered labels.</summary>
		public void RunTranslation(string a_language)
		{
			int column = string.Equals(a_language, "de", StringComparison.OrdinalIgnoreCase) ? 2 : 1;
			var entries = new Dictionary<string, string>();
			string folder = Path.Combine(m_env.AppPath, "Dictionaries");
			string[] files = Directory.Exists(folder) ? Directory.GetFiles(folder, "*.txt") : new string[0];
			foreach (string name in m_dictionaries)
			{
				foreach (string file in files)
				{
					if (!string.Equals(Path.GetFileNameWithoutExtension(file), name, StringComparison.OrdinalIgnoreCase))
						continue;
					foreach (string line in File.ReadAllLines(file, Encoding.UTF8))
					{
						string[] fields = line.Split('\t');
						if (fields.Length > column)
							entries[fields[0]] = fields[column];
					}
				}
			}
			m_entries = entries;

			foreach (CJaldetoLabel label in m_controls)
			{
				if (!string.IsNullOrEmpty(label.TranslatorKey))
					label.Caption = GetEntry(label.TranslatorKey);
			}
		}

		/// <summary>The entry's text, or the key itself where no loaded dictionary has it.</summary>
		public string GetEntry(string a_key)
		{
			string text;
			return m_entries.TryGetValue(a_key, out text) ? text : a_key;
		}
	}

	/// <summary>
	/// The base of a GUI function's page: a title from TranslatorKey, the wizard bar at the bottom
	/// (Back, Next, Cancel) and the device transfers of its arguments. A transfer completes a little
	/// later, from the page's message loop, with CommTransactionsFinished or CommTransactionsFinishedWithError.
	/// </summary>
	public class CJaldetoAuxGUIMethod : UserControl, IExternGUIControl
	{
		/// <summary>Milliseconds a device transfer takes; the page stays responsive meanwhile.</summary>
		private const int TransferTime = 20;

		public CJaldetoProgressBar CJaldetoProgressBar1;
		private readonly CJaldetoLabel m_title = new CJaldetoLabel();
		private int m_state;

		public CJaldetoAuxGUIMethod()
		{
			m_title.Dock = DockStyle.Top;
			m_title.Height = 40;
			m_title.Font = new Font(Font, FontStyle.Bold);
			CJaldetoProgressBar1 = new CJaldetoProgressBar();
			CJaldetoProgressBar1.Dock = DockStyle.Bottom;
			CJaldetoProgressBar1.BackButtonEnabled = false;
			CJaldetoProgressBar1.BackButton.Click += (sender, e) => { if (State > 0) { State = State - 1; StateChanged((CJaldetoButton)sender, State); } };
			CJaldetoProgressBar1.NextButton.Click += (sender, e) => { if (State < Steps) { State = State + 1; StateChanged((CJaldetoButton)sender, State); } else RequestClose(); };
			CJaldetoProgressBar1.CancelButton.Click += (sender, e) => RequestClose();
			Controls.Add(m_title);
			Controls.Add(CJaldetoProgressBar1);
			Size = new Size(576, 280);
		}

		public CJaldetoAuxGUIMethod(IFunctionArgument[] a_args, IAppEnvironment a_env) : this()
		{
			FunctionArguments = a_args;
			AppEnvironment = a_env;
			Translator = new CJaldetoPrivateGUITranslator(a_env);
		}

		public CJaldetoPrivateGUITranslator Translator { get; private set; }
		public IAppEnvironment AppEnvironment { get; private set; }
		public IFunctionArgument[] FunctionArguments { get; private set; }
		public int Steps { get; set; }
		public string TranslatorKey { get; set; }

		/// <summary>The current step; setting it enables the wizard bar's buttons (Back from step 1 on).</summary>
		public int State
		{
			get { return m_state; }
			set
			{
				m_state = value;
				CJaldetoProgressBar1.BackButtonEnabled = value > 0;
				CJaldetoProgressBar1.NextButtonEnabled = true;
				CJaldetoProgressBar1.CancelButtonEnabled = true;
			}
		}

		public event Action CommTransactionsFinished;
		public event Action<ICommunicationItemEventArgs> CommTransactionsFinishedWithError;
		/// <summary>Raised once the frame has handed its data to the page.</summary>
		public event Action UpdateDataToExternalControlFinished;
		/// <summary>The page hands its arguments back to the frame.</summary>
		public event Action<IFunctionArgument[]> UpdateData;

		public virtual void SetLanguage(string a_strLanguage)
		{
			Translator.RunTranslation(a_strLanguage);
			if (!string.IsNullOrEmpty(TranslatorKey))
				m_title.Caption = Translator.GetEntry(TranslatorKey);
		}

		protected virtual void StateChanged(CJaldetoButton sender, int NewState) { }

		public virtual bool Close()
		{
			return true;
		}

		/// <summary>Called by the frame when it has handed the page its data.</summary>
		public void UpdateDataToExternalControl()
		{
			if (UpdateDataToExternalControlFinished != null)
				UpdateDataToExternalControlFinished();
		}

		public void RaiseUpdateDataEvent()
		{
			if (UpdateData != null)
				UpdateData(FunctionArguments);
		}

		public void WriteToDevice(IFunctionArgument a_arg)
		{
			Transfer(a_arg, true);
		}

		public void ReadFromDevice(IFunctionArgument a_arg)
		{
			Transfer(a_arg, false);
		}

		private void Transfer(IFunctionArgument a_arg, bool a_write)
		{
			var timer = new Timer { Interval = TransferTime };
			timer.Tick += delegate
			{
				timer.Dispose();
				try
				{
					if (a_write)
						AppEnvironment.Communication.Write(a_arg);
					else
						AppEnvironment.Communication.Read(a_arg);
				}
				catch (Exception ex)
				{
					if (CommTransactionsFinishedWithError != null)
						CommTransactionsFinishedWithError(new CCommunicationItemEventArgs(a_arg, ex.Message));
					return;
				}
				if (CommTransactionsFinished != null)
					CommTransactionsFinished();
			};
			timer.Start();
		}

		/// <summary>Closes the frame's window, which asks Close(); without a window it asks Close() itself.</summary>
		private void RequestClose()
		{
			Form form = FindForm();
			if (form != null)
				form.Close();
			else
				Close();
		}
	}
}

namespace JALDETO.GUI.Controls
{
	public class CJaldetoLabel : Label
	{
		public CJaldetoLabel()
		{
			TranslatorKey = "";
		}

		public string Caption
		{
			get { return Text; }
			set { Text = value; }
		}

		public string TranslatorKey { get; set; }
	}

	public class CJaldetoButton : Button { }

	/// <summary>The wizard bar of a page: Back, Next and Cancel.</summary>
	public class CJaldetoProgressBar : UserControl
	{
		public readonly CJaldetoButton BackButton = new CJaldetoButton();
		public readonly CJaldetoButton NextButton = new CJaldetoButton();
		public readonly CJaldetoButton CancelButton = new CJaldetoButton();

		public CJaldetoProgressBar()
		{
			Height = 32;
			BackButton.Text = "< Back";
			NextButton.Text = "Next >";
			CancelButton.Text = "Cancel";
			BackButton.Location = new Point(8, 4);
			NextButton.Location = new Point(96, 4);
			CancelButton.Location = new Point(184, 4);
			Controls.AddRange(new Control[] { BackButton, NextButton, CancelButton });
		}

		public int Steps { get; set; }

		public bool BackButtonEnabled
		{
			get { return BackButton.Enabled; }
			set { BackButton.Enabled = value; }
		}

		public bool NextButtonEnabled
		{
			get { return NextButton.Enabled; }
			set { NextButton.Enabled = value; }
		}

		public bool CancelButtonEnabled
		{
			get { return CancelButton.Enabled; }
			set { CancelButton.Enabled = value; }
		}
	}
}
