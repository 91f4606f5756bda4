// Stand-in for the frame application and the DTM framework: creates the DTM as a frame does,
// calls a private function by assembly, class and method name as the framework does, and shows
// the pages that GUI functions return. It runs from the DTM's folder, which is the environment's
// AppPath. Usage: see README.md.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using DtmMainLib.DtmMain;
using IKS.DTM.FDT.Runtime;
using IKS.DTM.PrivateFunctions;
using JALDETO.GUI;
using Microsoft.VisualBasic;
using NE107Communication;
using NE107Controls;

namespace Frame
{
	public static class Program
	{
		private static readonly string DtmFolder = AppDomain.CurrentDomain.BaseDirectory;

		[STAThread]
		public static int Main(string[] a_args)
		{
			var words = new List<string>();
			string language = "en", device = null;
			TCurrentAction action = TCurrentAction._ctaNormal;
			for (int i = 0; i < a_args.Length; i++)
			{
				if (a_args[i] == "--lang") language = a_args[++i];
				else if (a_args[i] == "--action") action = (TCurrentAction)Enum.Parse(typeof(TCurrentAction), "_cta" + a_args[++i]);
				else if (a_args[i] == "--device") device = a_args[++i];
				else words.Add(a_args[i]);
			}
			var env = new AppEnvironment(DtmFolder, language, action, device == null ? null : new Device(File.ReadAllLines(device)));

			string command = words.Count > 0 ? words[0] : "";
			if (command == "dtm")
				Dtm(words.Contains("--no-init"), env);
			else if (command == "call" && words.Count >= 4)
				Call(words[1], words[2], words[3], words.GetRange(4, words.Count - 4), env);
			else if (command == "ne107" && words.Count == 2)
				Ne107(words[1], env);
			else
			{
				Console.WriteLine("usage: Frame.exe [--lang en|de] [--action DeviceDocument|ExportMenuStructure] [--device FILE]\n" +
				                  "       dtm [--no-init] | call ASSEMBLY CLASS METHOD [NAME=VALUE[|DEFAULT[|FLAGS]]]... | ne107 FILE");
				return 2;
			}
			return 0;
		}

		/// <summary>Registers the DTM's assembly as regasm does, creates and initialises the DTM, shows its GUI, unregisters.</summary>
		private static void Dtm(bool a_noInit, IAppEnvironment a_env)
		{
			Assembly dtm = Assembly.LoadFrom(Path.Combine(DtmFolder, "ff45d201100.dll"));
			RunComFunctions(dtm, typeof(ComRegisterFunctionAttribute));
			PrintRegistered();

			var main = (CDtmMainPrototypeFF)Interaction.CreateObject("ff45d201_1_00.CDtmMain");
			Console.WriteLine("Installation path: " + main.InstallationPath);
			if (!a_noInit)
				main.RTContext = a_env;
			main.AboutDialog();

			var gui = (Control)Interaction.CreateObject("ff45d201_1_00.CDtmGUIControl");
			var form = new Form { Text = (string)gui.GetType().GetProperty("AssemblyName").GetValue(gui, null), ClientSize = gui.Size };
			form.Controls.Add(gui);
			Application.Run(form);

			RunComFunctions(dtm, typeof(ComUnregisterFunctionAttribute));
			PrintRegistered();
		}

		private static void RunComFunctions(Assembly a_assembly, Type a_attribute)
		{
			foreach (Type type in a_assembly.GetTypes())
				foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static))
					if (method.IsDefined(a_attribute, false))
						method.Invoke(null, new object[] { type });
		}

		private static void PrintRegistered()
		{
			Console.WriteLine("Registered: " + CRTRegisterServices.Registered.Count);
			foreach (KeyValuePair<Type, CRTRegisterServices.RTCommProtocolId> entry in CRTRegisterServices.Registered)
				Console.WriteLine("  " + entry.Key.FullName + " (" + entry.Value + ")");
		}

		/// <summary>Calls the Shared function with the arguments and the environment, as the framework does.</summary>
		private static void Call(string a_assembly, string a_class, string a_method, List<string> a_args, IAppEnvironment a_env)
		{
			string file = a_assembly.EndsWith(".dll") ? a_assembly : a_assembly + ".dll";
			Type type = Assembly.LoadFrom(Path.Combine(DtmFolder, file)).GetType(a_class, true);
			IFunctionArgument[] args = a_args.ConvertAll(arg => (IFunctionArgument)new FunctionArgument(arg)).ToArray();

			object result = type.GetMethod(a_method).Invoke(null, new object[] { args, a_env });
			Console.WriteLine("Returned: " + (result ?? "Nothing"));
			PrintArguments(args);

			var page = result as IExternGUIControl;
			if (page != null)
				Show((Control)page, a_method, page.SetLanguage, page.Close);
		}

		private static void PrintArguments(IFunctionArgument[] a_args)
		{
			foreach (IFunctionArgument arg in a_args)
				Console.WriteLine("  " + arg);
		}

		/// <summary>Shows the status control in a NestingGroupBox with its workaround on.</summary>
		private static void Ne107(string a_file, IAppEnvironment a_env)
		{
			var status = new NE107StatusControl(new CDiagnosisFileStateMachine(a_file), new IFunctionArgument[0], a_env) { Dock = DockStyle.Fill };
			var box = new NestingGroupBox { Text = "NE107", Size = status.Size + new Size(16, 24), NestingBugWorkaround = true };
			box.CustomSizeChangedEvent = () => Console.WriteLine("Group box size: " + box.Size);
			box.Controls.Add(status);
			Show(box, "NE107", status.SetLanguage, () => true);
		}

		/// <summary>A window with a Language menu; the control hands its data on and is asked before the window closes.</summary>
		private static void Show(Control a_control, string a_title, Action<string> a_setLanguage, Func<bool> a_close)
		{
			var menu = new MenuStrip();
			var languages = new ToolStripMenuItem("Language");
			languages.DropDownItems.Add("English", null, (s, e) => a_setLanguage("en"));
			languages.DropDownItems.Add("Deutsch", null, (s, e) => a_setLanguage("de"));
			menu.Items.Add(languages);

			var form = new Form { Text = a_title, ClientSize = a_control.Size + new Size(0, 24) };
			a_control.Dock = DockStyle.Fill;
			form.Controls.Add(a_control);
			form.Controls.Add(menu);
			form.MainMenuStrip = menu;

			var page = a_control as CJaldetoAuxGUIMethod;
			if (page != null)
			{
				page.UpdateData += args => { Console.WriteLine("Data handed back:"); PrintArguments(args); };
				form.Shown += (s, e) => page.UpdateDataToExternalControl();
			}
			form.FormClosing += (s, e) =>
			{
				e.Cancel = !a_close();
				if (e.Cancel)
					Console.WriteLine("Close() refused: the page stays open");
			};
			Application.Run(form);
		}
	}
}
