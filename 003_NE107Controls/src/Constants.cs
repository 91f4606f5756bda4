namespace NE107Controls
{
	/// <summary>
	/// The NE107 dictionary and the keys of the status control's own texts in it.
	/// </summary>
	public class Constants
	{
		public const string NE107_DICTIONARY				= "NE107Controls";

		public const string TEXTREF_CURRENTSTATUS			= "TXT_NE107_CurrentStatus";
		public const string TEXTREF_DETAILEDINFO			= "TXT_NE107_DetailedInfo";
		public const string TEXTREF_READFROMDEVICE			= "TXT_NE107_ReadFromDevice";
		public const string TEXTREF_STATE_READING			= "TXT_NE107_StateReading";
		public const string TEXTREF_STATE_FAILED			= "TXT_NE107_StateFailed";
		/// <summary>Followed by the number of raised events.</summary>
		public const string TEXTREF_STATE_UPDATED			= "TXT_NE107_StateUpdated";
		public const string TEXTREF_GROUPDESC				= "TXT_NE107_GroupDescription";
		public const string TEXTREF_EVENTDESC				= "TXT_NE107_EventDescription";
		public const string TEXTREF_EVENTMEAS				= "TXT_NE107_EventMeasures";
		public const string TEXTREF_GROUPMAPPINGHINT		= "TXT_NE107_GroupMappingHint";
	}
}
