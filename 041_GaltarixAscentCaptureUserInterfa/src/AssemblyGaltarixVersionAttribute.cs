/*
 * Carries a version string on an assembly: the constructor stores it and the read-only property
 * returns it unchanged.
 */
using System;

namespace Galtarix.AscentCapture.UserInterface
{
    [System.AttributeUsage(System.AttributeTargets.Assembly)]
    public class AssemblyGaltarixVersionAttribute : System.Attribute
    {
        /// <summary>
        /// Set only by the constructor; null or empty values pass through unchecked.
        /// </summary>
        private string _strGaltarixVersion;
        public AssemblyGaltarixVersionAttribute(string strVersion)
        {
            _strGaltarixVersion = strVersion;
        }
        public string GaltarixVersion
        {
            get
            {
                return _strGaltarixVersion;
            }
        }
    }
}
