using System;
using System.Globalization;
using System.Resources;

namespace CBIOS4NET
{
	/// <summary>
	/// Status values of the CBIOS layer itself rather than of a box.
	/// </summary>
	public enum CBIOSErr : uint
	{
		/// <summary>The driver could not start, or a scan failed (its -1).</summary>
		ERR_ILLEGAL = 0xFFFFFFFF
	}
}

namespace CBIOS4NET.Locale
{
	/// <summary>
	/// Language of the SDK's error messages (the CBIOSErrors and DPErrors resources).
	/// </summary>
	public static class ErrorMessages
	{
		/// <summary>Culture of the messages; null follows the current UI culture.</summary>
		public static CultureInfo Culture { get; set; }

		/// <summary>
		/// The message stored under the code's key ("0x" and eight hex digits); a code without
		/// one gets the "Unknown" message, which names the code.
		/// </summary>
		internal static string Get(ResourceManager rm, uint code)
		{
			return rm.GetString("0x" + code.ToString("X8"), Culture)
				?? string.Format(rm.GetString("Unknown", Culture), code);
		}
	}
}

namespace DataProtection
{
	/// <summary>
	/// Error codes of the data-protection (file encryption filter) part.
	/// </summary>
	public enum DPErrorCode
	{
		/// <summary>No box is attached, so the filter service refuses to work.</summary>
		DP_ERR_NO_BOX = 0x300,
		/// <summary>The filter is not started in any process.</summary>
		DP_ERR_FILTER_NOT_ACTIVE = 0x301,
		/// <summary>An encryption key must be 32 bytes long.</summary>
		DP_ERR_WRONG_KEY_LENGTH = 0x302
	}
}
