// Stand-in for what the frame application and the DTM framework hand the DTM's private functions:
// their arguments, the application environment and the device connection. The device is a file
// (see Device); the environment prints what it is asked to show.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;

namespace Frame
{
	public class FunctionArgument : IFunctionArgument
	{
		/// <summary>ARG form: NAME=VALUE[|DEFAULT[|FLAGS]]; FLAGS as TTreeItemFlags names or a number.</summary>
		public FunctionArgument(string a_arg)
		{
			int eq = a_arg.IndexOf('=');
			string[] parts = a_arg.Substring(eq + 1).Split('|');
			Name = a_arg.Substring(0, eq);
			Value = parts[0];
			DefaultValue = parts.Length > 1 ? parts[1] : "";
			if (parts.Length > 2)
				TreeItemFlags = (TTreeItemFlags)Enum.Parse(typeof(TTreeItemFlags), parts[2]);
		}

		public string Name { get; private set; }
		public string Value { get; set; }
		public string DefaultValue { get; private set; }
		public TTreeItemFlags TreeItemFlags { get; set; }

		/// <summary>The value as a whole number; 0 where it is none.</summary>
		public int IntValue
		{
			get { int value; int.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out value); return value; }
			set { Value = value.ToString(CultureInfo.InvariantCulture); }
		}

		/// <summary>The value as a number with '.' as decimal point; 0 where it is none.</summary>
		public double DoubleValue
		{
			get { double value; double.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, out value); return value; }
			set { Value = value.ToString("R", CultureInfo.InvariantCulture); }
		}

		public override string ToString()
		{
			return Name + " = " + Value + " (default " + DefaultValue + ", flags " + TreeItemFlags + ")";
		}
	}

	public class AppEnvironment : IAppEnvironment
	{
		public AppEnvironment(string a_appPath, string a_language, TCurrentAction a_action, ICommunication a_communication)
		{
			AppPath = a_appPath;
			Language = a_language;
			CurrentAction = a_action;
			Communication = a_communication;
		}

		public string AppPath { get; private set; }
		public string Language { get; private set; }
		public TCurrentAction CurrentAction { get; private set; }
		public ICommunication Communication { get; private set; }

		public string AppropriateGuiLabel
		{
			get { return "Frame"; }
		}

		public void ShowMessage(string a_text, string a_caption, MessageBoxButtons a_buttons, MessageBoxIcon a_icon, MessageBoxDefaultButton a_defaultButton)
		{
			Console.WriteLine("[" + a_caption + "] " + a_text);
		}
	}

	/// <summary>
	/// Stand-in for the device: one parameter a line, its name and one or more values split by
	/// blanks ('#' starts a comment line). Successive reads give the values in turn, the last one
	/// staying; a write sets the value and prints it. A parameter the device does not name is
	/// refused.
	/// </summary>
	public class Device : ICommunication
	{
		private readonly Dictionary<string, List<string>> m_values = new Dictionary<string, List<string>>();

		public Device(string[] a_lines)
		{
			foreach (string line in a_lines)
			{
				string[] fields = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
				if (fields.Length > 1 && !fields[0].StartsWith("#"))
					m_values[fields[0]] = new List<string>(fields).GetRange(1, fields.Length - 1);
			}
		}

		public void openConnection(TValidateType a_type)
		{
			Console.WriteLine("Device: connection opened (" + a_type + ")");
		}

		public void closeConnection()
		{
			Console.WriteLine("Device: connection closed");
		}

		public void Read(IFunctionArgument a_arg)
		{
			List<string> values = Values(a_arg);
			a_arg.Value = values[0];
			if (values.Count > 1)
				values.RemoveAt(0);
		}

		public void Write(IFunctionArgument a_arg)
		{
			Values(a_arg);
			m_values[a_arg.Name] = new List<string> { a_arg.Value };
			Console.WriteLine("Device: " + a_arg.Name + " = " + a_arg.Value + " written");
		}

		private List<string> Values(IFunctionArgument a_arg)
		{
			List<string> values;
			if (!m_values.TryGetValue(a_arg.Name, out values))
				throw new InvalidOperationException("The device refused " + a_arg.Name);
			return values;
		}
	}
}
