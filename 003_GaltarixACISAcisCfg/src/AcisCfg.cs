namespace Galtarix.ACIS.AcisCfg
{
    /// <summary>The program's strings (AcisCfg.resx).</summary>
    internal static class AcisCfg
    {
        private static readonly System.Resources.ResourceManager s_oResources =
            new System.Resources.ResourceManager("Galtarix.ACIS.AcisCfg.AcisCfg", typeof(AcisCfg).Assembly);

        /// <summary>The usage text: {0} and {2} are two tabs, {1} and {3} new lines, {4} one tab.</summary>
        internal static string IDS_DISABLE_MESSAGE
        {
            get { return s_oResources.GetString("IDS_DISABLE_MESSAGE"); }
        }
    }
}
