// Win32 locale query the report engine (007_FlexReport) asks for its default paper size; answered from .NET's culture data.
using System.Globalization;
using System.Text;

namespace C1.Util.Win
{
	public static partial class Win32
	{
		/// <summary>LOCALE_IPAPERSIZE: "1" letter, "9" A4 (DMPAPER values).</summary>
		public const uint LOCALE_IPAPERSIZE = 0x100A;
		/// <summary>LOCALE_SABBREVCTRYNAME: the three-letter country code.</summary>
		public const uint LOCALE_SABBREVCTRYNAME = 0x7;

		/// <summary>
		/// Answers LOCALE_IPAPERSIZE and LOCALE_SABBREVCTRYNAME for a culture name; returns the length written
		/// plus one, or 0 when the query or the culture is unknown.
		/// </summary>
		public static int GetLocaleInfoEx(string localeName, uint lcType, StringBuilder data, int size)
		{
			RegionInfo region;
			try
			{
				string name = string.IsNullOrEmpty(localeName) ? CultureInfo.CurrentCulture.Name : localeName;
				region = new RegionInfo(CultureInfo.GetCultureInfo(name).LCID);
			}
			catch (System.Exception)
			{
				return 0;
			}
			string value;
			if (lcType == LOCALE_IPAPERSIZE)
				value = region.TwoLetterISORegionName == "US" || region.TwoLetterISORegionName == "CA" ? "1" : "9";
			else if (lcType == LOCALE_SABBREVCTRYNAME)
				value = region.ThreeLetterISORegionName;
			else
				return 0;
			if (data != null)
			{
				data.Length = 0;
				data.Append(value);
			}
			return value.Length + 1;
		}
	}
}
