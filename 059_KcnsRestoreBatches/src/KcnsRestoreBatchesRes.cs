namespace KcnsRestoreBatches {
    /// <summary>The program's texts, from KcnsRestoreBatchesRes.resx.</summary>
    internal class KcnsRestoreBatchesRes {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new global::System.Resources.ResourceManager("KcnsRestoreBatches.KcnsRestoreBatchesRes", typeof(KcnsRestoreBatchesRes).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>An error occurred: (the error's message follows)</summary>
        internal static string IDS_ERROR_MSG { get { return ResourceManager.GetString("IDS_ERROR_MSG"); } }

        /// <summary>Login failed.</summary>
        internal static string IDS_LOGIN_FAILED { get { return ResourceManager.GetString("IDS_LOGIN_FAILED"); } }

        /// <summary>Login required.</summary>
        internal static string IDS_LOGIN_REQUIRED { get { return ResourceManager.GetString("IDS_LOGIN_REQUIRED"); } }

        /// <summary>The usage example; {0} separates the lines.</summary>
        internal static string IDS_USAGE_EXAMPLE { get { return ResourceManager.GetString("IDS_USAGE_EXAMPLE"); } }

        /// <summary>The parameters; {0} is a line break with an indent, {1} an indent; product tokens are replaced.</summary>
        internal static string IDS_USAGE_PARAMETERS { get { return ResourceManager.GetString("IDS_USAGE_PARAMETERS"); } }
    }
}
