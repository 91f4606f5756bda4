using System;
using System.Reflection;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;

namespace NE107Controls.Methods
{
	public class CNE107Methods
	{
		/// <summary>
		/// Shows an OK error box titled with the failing type and method; the body adds the
		/// executing assembly, the exception source and the message. Without an environment it is a
		/// plain message box.
		/// </summary>
		public static void ShowExceptionMessage(Exception a_exception, MethodBase a_method, IAppEnvironment a_env)
		{
			string context	= "Exception occured in " + a_method.ReflectedType.ToString() + "." + a_method.Name;
			string text		= "Exception occured in " + Environment.NewLine +
							  "Assembly: " + Assembly.GetExecutingAssembly().ToString() + Environment.NewLine +
							  "Function: " + a_method.ReflectedType.ToString() + "." + a_method.Name + Environment.NewLine +
							  "Exception Source: " + a_exception.Source + Environment.NewLine +
							  "Exception Message: " + a_exception.Message;

			if (a_env != null)
				a_env.ShowMessage(text, context, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			else
				MessageBox.Show(text, context, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}
}
