// Stand-in for the DTM framework's private-function interfaces (IKS.DTM.PrivateFunctions): the
// types through which the framework hands arguments, the environment and the device connection
// to the DTM's private functions. The frame stand-in (stubs/Frame) implements the interfaces.
using System;
using System.Windows.Forms;

namespace IKS.DTM.PrivateFunctions
{
	public enum TCurrentAction { _ctaNormal, _ctaDeviceDocument, _ctaExportMenuStructure }

	[Flags]
	public enum TTreeItemFlags { _tifReadable = 1, _tifGrayed = 2, _tifHighlighted = 4 }

	public enum TValidateType { BlockPermission }

	/// <summary>One argument of a private function: a variable of the data model.</summary>
	public interface IFunctionArgument
	{
		string Name { get; }
		string Value { get; set; }
		int IntValue { get; set; }
		double DoubleValue { get; set; }
		string DefaultValue { get; }
		TTreeItemFlags TreeItemFlags { get; set; }
	}

	/// <summary>The device connection; Nothing in the environment while the DTM is offline.</summary>
	public interface ICommunication
	{
		void openConnection(TValidateType a_type);
		void closeConnection();
		/// <summary>Reads the argument's value from the device; throws where the device refuses.</summary>
		void Read(IFunctionArgument a_arg);
		/// <summary>Writes the argument's value to the device; throws where the device refuses.</summary>
		void Write(IFunctionArgument a_arg);
	}

	public interface IAppEnvironment
	{
		void ShowMessage(string a_text, string a_caption, MessageBoxButtons a_buttons, MessageBoxIcon a_icon, MessageBoxDefaultButton a_defaultButton);
		TCurrentAction CurrentAction { get; }
		string Language { get; }
		string AppropriateGuiLabel { get; }
		/// <summary>The DTM's folder.</summary>
		string AppPath { get; }
		ICommunication Communication { get; }
	}

	/// <summary>What the frame calls on the control that a GUI function returns.</summary>
	public interface IExternGUIControl
	{
		void SetLanguage(string a_strLanguage);
		/// <summary>False keeps the control open.</summary>
		bool Close();
	}

	public interface ICommunicationItemEventArgs
	{
		IFunctionArgument Argument { get; }
		string Reason { get; }
	}

	public class CCommunicationItemEventArgs : ICommunicationItemEventArgs
	{
		public CCommunicationItemEventArgs(IFunctionArgument a_arg, string a_reason)
		{
			Argument = a_arg;
			Reason = a_reason;
		}

		public IFunctionArgument Argument { get; private set; }
		public string Reason { get; private set; }
	}
}
