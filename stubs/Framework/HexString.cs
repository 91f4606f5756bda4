// Stand-in for the Profibus/FF communication library's hex string (ICS.DTM.Comm_PB.BMCP.CHexString):
// a number as upper-case hex text and back, with two's complement for negative numbers.
using System;

namespace ICS.DTM.Comm_PB.BMCP
{
	public class CHexString
	{
		public CHexString() : this("") { }

		public CHexString(string a_hex)
		{
			Value = a_hex;
		}

		public string Value { get; set; }

		/// <summary>Sets Value to the number in hex, at least a_minDigits long (0: as long as needed).</summary>
		public void ConvertFromNumber(long a_value, int a_minDigits)
		{
			Value = a_value.ToString("X" + a_minDigits);
		}

		/// <summary>Parses Value (at most 16 hex digits); throws where it is no hex number.</summary>
		public void ConvertToNumber(ref long a_value)
		{
			a_value = Convert.ToInt64(Value, 16);
		}
	}
}
