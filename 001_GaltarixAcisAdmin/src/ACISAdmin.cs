using System.Resources;

namespace Galtarix.Acis.Admin
{
    /// <summary>
    /// The typed strings of the administration dialogs' resources (Galtarix.Acis.Admin.ACISAdmin,
    /// the table ACISCentralAdminRes reads by key).
    /// </summary>
    internal class ACISAdmin
    {
        private static readonly ResourceManager sm_oResourceManager = new ResourceManager("Galtarix.Acis.Admin.ACISAdmin", typeof(ACISAdmin).Assembly);

        internal static string EnterpriseLicenseRequiredForAlternateSites
        {
            get { return sm_oResourceManager.GetString("EnterpriseLicenseRequiredForAlternateSites"); }
        }

        internal static string EnterpriseLicenseRequiredForBatchUploadSettings
        {
            get { return sm_oResourceManager.GetString("EnterpriseLicenseRequiredForBatchUploadSettings"); }
        }
    }
}
