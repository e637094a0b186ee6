namespace KcnsRemoveCentralSite {
    /// <summary>The program's texts, from KcnsRemoveCentralSiteRes.resx.</summary>
    internal class KcnsRemoveCentralSiteRes {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new global::System.Resources.ResourceManager("KcnsRemoveCentralSite.KcnsRemoveCentralSiteRes", typeof(KcnsRemoveCentralSiteRes).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>Site list is empty</summary>
        internal static string IDS_EMPTY_SITE_LIST { get { return ResourceManager.GetString("IDS_EMPTY_SITE_LIST"); } }

        /// <summary>An error occurred:</summary>
        internal static string IDS_ERROR_MSG { get { return ResourceManager.GetString("IDS_ERROR_MSG"); } }

        /// <summary>Login failed.</summary>
        internal static string IDS_LOGIN_FAILED { get { return ResourceManager.GetString("IDS_LOGIN_FAILED"); } }

        /// <summary>Login required.</summary>
        internal static string IDS_LOGIN_REQUIRED { get { return ResourceManager.GetString("IDS_LOGIN_REQUIRED"); } }

        /// <summary>The usage examples; {0} separates the lines.</summary>
        internal static string IDS_USAGE_EXAMPLE { get { return ResourceManager.GetString("IDS_USAGE_EXAMPLE"); } }

        /// <summary>The parameters; {0} is a line break with an indent, {1} an indent.</summary>
        internal static string IDS_USAGE_PARAMETERS { get { return ResourceManager.GetString("IDS_USAGE_PARAMETERS"); } }
    }
}
