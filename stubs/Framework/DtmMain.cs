// Stand-ins for the DTM framework's base classes (DtmMainLib) and its runtime registration
// services (IKS.DTM.FDT.Runtime). Plain: the DTM base keeps what the frame hands it, the GUI base
// is an empty UserControl, and registration is a list the frame can print.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace DtmMainLib.DtmMain
{
	public class CDtmMainPrototypeFF
	{
		/// <param name="a_installationPath">The DTM's folder.</param>
		/// <param name="a_flag">Kept for the signature; the stand-in does not use it.</param>
		public CDtmMainPrototypeFF(string a_installationPath, bool a_flag)
		{
			InstallationPath = a_installationPath;
		}

		public string InstallationPath { get; private set; }

		/// <summary>The frame's runtime context: Nothing until the frame has initialised the DTM.</summary>
		public object RTContext { get; set; }

		public virtual void AboutDialog() { }
	}
}

namespace DtmMainLib.GUI
{
	public class CJaldetoActiveXInterface : UserControl { }
}

namespace IKS.DTM.FDT.Runtime
{
	public static class CRTRegisterServices
	{
		public enum RTCommProtocolId { eActiveX }

		/// <summary>The registered types with their protocol, for the frame to list.</summary>
		public static readonly Dictionary<Type, RTCommProtocolId> Registered = new Dictionary<Type, RTCommProtocolId>();

		public static void Register(Type a_type, RTCommProtocolId a_protocol)
		{
			Registered[a_type] = a_protocol;
		}

		public static void Unregister(Type a_type)
		{
			Registered.Remove(a_type);
		}
	}
}
