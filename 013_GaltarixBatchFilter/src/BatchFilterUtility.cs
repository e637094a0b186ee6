using System;
using System.Text.RegularExpressions;
using Galtarix.BatchFilter;

namespace Galtarix.BatchFilter
{
	/// <summary>
	/// This static class contains useful functions which are intended to be used throughout the
	/// BatchFilter control and the class which instantiates the control.
	/// </summary>
	class BatchFilterUtility
	{
		/// <summary>
		/// This static class does not need a constructor.
		/// </summary>
		private BatchFilterUtility() {}
		
		/// <summary>
		/// This function removes the localized accelerator substring (e.g. "(L)") from the passed in
		/// localized control name.
		/// </summary>
		/// <param name="strLocalizedSubject">The passed in string</param>
		/// <returns>
		/// Returns the input string, less any localized accelerators (e.g. "(L)").
		/// </returns>
		public static string ReplaceLocalizedAccelerator(string strLocalizedSubject)
		{
			string strName = strLocalizedSubject;
			
			// Removes every parenthesized single character from this class anywhere in the text,
			// e.g. "Status(S)" becomes "Status". The class also matches '|'.
			if (Regex.IsMatch(strName, @"\([A-Z|a-z]\)"))
			{
				strName = Regex.Replace(strName, @"\([A-Z|a-z]\)", "");
			}

			return strName;
		}
	}
}
