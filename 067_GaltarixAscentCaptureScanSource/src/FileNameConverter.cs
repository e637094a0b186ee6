using System;
using System.Text.RegularExpressions;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// Turns a source or profile name into a name that a file may have, and back: each character
    /// that a file name may not hold becomes % and its two hex digits. A name that a file may
    /// already have stays as it is, so a name converted twice is converted once.
    /// </summary>
    public static class FileNameConverter
    {
        private const string cm_strInvalid = "\\/:*?\"<>|";

        public static string ValidName(string strName)
        {
            return Regex.Replace(strName, "[\\\\/:*?\"<>|\\x00-\\x1f]", m => "%" + ((int)m.Value[0]).ToString("X2"));
        }

        public static string OriginalName(string strValidName)
        {
            return Regex.Replace(strValidName, "%([0-9A-F]{2})", m =>
            {
                char c = (char)Convert.ToInt32(m.Groups[1].Value, 16);
                return c < ' ' || cm_strInvalid.IndexOf(c) >= 0 ? c.ToString() : m.Value;
            });
        }
    }
}
