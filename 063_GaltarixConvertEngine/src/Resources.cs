/*
 * Gives the strUnsupportedVersion text through one ResourceManager. Each get looks the text up for
 * the current UI culture.
 */
using System.Resources;

namespace Galtarix.ConvertEngine
{
    /// <summary>The strings of Resources.resx.</summary>
    internal static class Resources
    {
        private static readonly ResourceManager sm_oManager = new ResourceManager("Galtarix.ConvertEngine.Resources", typeof(Resources).Assembly);

        internal static string strUnsupportedVersion
        {
            get { return sm_oManager.GetString("strUnsupportedVersion"); }
        }
    }
}
