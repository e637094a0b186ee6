/*
 * Holds the string constants that the admin forms look up through a DorvolinResourceManager whose
 * base name is Galtarix.Acis.Admin.ACISAdmin; a form creates an instance, passes one of these
 * constants to GetString and formats the result.
 */
using Galtarix.RENLETEC.Error;

namespace Galtarix.Acis.Admin
{
    public class ACISCentralAdminRes : DorvolinResourceManager
    {
        /// <summary>
        /// Unlike most of its neighbours, cm_strTITLE (and cm_strBatchMgrTitle below) holds literal
        /// text with a {ProductName} placeholder rather than an IDS_ key.
        /// </summary>
        public const string cm_strTITLE = "{ProductName} Administration";
        public const string cm_strIDS_MSG1 = "IDS_1001";
        public const string cm_strIDS_MSG2 = "IDS_1002";
        public const string cm_strIDS_2001 = "IDS_2001";
        public const string cm_strIDS_2002 = "IDS_2002";
        public const string cm_strIDS_2003 = "IDS_2003";
        public const string cm_strIDS_2004 = "IDS_2004";
        public const string cm_strIDS_2005 = "IDS_2005";
        /// <summary>
        /// Constant names and key numbers do not line up one to one: cm_strIDS_MSG31 holds IDS_3001
        /// and cm_strModuleDlgTitle holds IDS_4001, so search by the value when tracing an entry.
        /// </summary>
        public const string cm_strIDS_MSG31 = "IDS_3001";
        public const string cm_strIDS_MSG32 = "IDS_3002";
        public const string cm_strIDS_MSG33 = "IDS_3003";
        public const string cm_strModuleDlgTitle = "IDS_4001";
        public const string cm_strProfClose = "IDS_4002";
        public const string cm_strProfSaveAs = "IDS_4003";
        public const string cm_strProfDelete = "IDS_4004";
        public const string cm_strProfUsed = "IDS_4005";
        public const string cm_strProfLicense = "IDS_4006";
        public const string cm_strLicUnsufficient = "IDS_4007";
        public const string cm_strNoneProfSaveAs = "IDS_4008";
        public const string cm_strNoneProfClose = "IDS_4009";
        public const string cm_strBatchRouting = "IDS_4010";
        public const string cm_strBatchMgrTitle = "{ProductName} Administration";
        public const string cm_strCentralControl = "IDS_6000";
        public const string cm_strPollingSettingsNotPresent = "IDS_6001";
        /// <summary>
        /// These two hold executable file names, not lookup keys.
        /// </summary>
        public const string ScanModuleID = "scan.exe";
        public const string ReleaseModuleID = "release.exe";
        public const string cm_strUnableToOverwriteSystemProfile = "IDS_1003";
        /// <summary>
        /// From here on, each value is a plain word equal to its constant's name; the module
        /// assignment form uses cm_strCentralSiteOverrideTitle as a format string whose {0}
        /// receives the batch class name.
        /// </summary>
        public const string cm_strYearly = "Yearly";
        public const string cm_strMonthly = "Monthly";
        public const string cm_strNone = "None";
        public const string cm_strNoLimit = "NoLimit";
        public const string cm_strLicenseLimitWarning = "LicenseLimitWarning";
        public const string cm_strLicenseLimitMax = "LicenseLimitMax";
        public const string cm_strLicensesNoLongerExist = "LicensesNoLongerExist";
        public const string cm_strInvalidLicenseLimits = "InvalidLicenseLimits";
        public const string cm_strBatchCreationSite = "BatchCreationSite";
        public const string cm_strCentralSite = "CentralSite";
        public const string cm_strCentralSiteOverrideTitle = "CentralSiteOverrideTitle";
        public const string cm_strInsufficientACISRemoteSiteLicense = "InsufficientACISRemoteSiteLicense";
        public const string cm_strHasLicenseTrue = "HasLicenseTrue";
        public const string cm_strHasLicenseFalse = "HasLicenseFalse";

        public ACISCentralAdminRes() : base("Galtarix.Acis.Admin.ACISAdmin")
        {
        }
    }
}
