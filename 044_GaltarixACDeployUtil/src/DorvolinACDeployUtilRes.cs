/*
 * Wraps a resource manager bound to the named resource set and exposes each resource key used for
 * console output as a read-only field. Callers create an instance and pass one of these fields to
 * GetString to fetch the text; several texts are format strings filled with current or new values.
 */
using KASBUError = Galtarix.RENLETEC.Error;
using System.Resources;

namespace Galtarix.ACDeployUtil
{
	// Wrapper class for C# resources.
	internal class DorvolinACDeployUtilRes : KASBUError.DorvolinResourceManager
	{
		// Constructor.
		public DorvolinACDeployUtilRes() : base("Galtarix.ACDeployUtil.DorvolinACDeployUtilRes")
		{
		}

		// Members.
		public readonly string	cm_strDetectedServ			= "DetectedServCfg";
		public readonly string	cm_strDetectedStand			= "DetectedStandCfg";
		public readonly string	cm_strDetectedWork			= "DetectedWorkCfg";
		/// <summary>
		/// NewVal heads the value list after changes are made, and CurVal heads it when only
		/// current values are displayed.
		/// </summary>
		public readonly string	cm_strNewVal				= "NewValues";
		public readonly string	cm_strCurVal				= "CurrentValues";
		/// <summary>
		/// Format strings, each filled with one value: server path, site name, site ID or station
		/// ID.
		/// </summary>
		public readonly string	cm_strNewServPath			= "NewServerPath";
		public readonly string	cm_strNewSiteName			= "NewSiteName";
		public readonly string	cm_strNewSiteID				= "NewSiteID";
		public readonly string	cm_strNewStationID			= "NewStationID";
        /// <summary>
        /// Completion headings, one for each configuration type.
        /// </summary>
        public readonly string cm_strNewServComplete		= "NewServerComplete";
        public readonly string cm_strNewStandComplete		= "NewStandaloneComplete";
        public readonly string cm_strNewWorkComplete		= "NewWorkstationComplete";
        public readonly string cm_strNewBatchNotificationServerName="NewBatchNotificationServerName";
		public readonly string	cm_strUsage					= "HelpUsage";
		public readonly string	cm_strServerDefault			= "ServDefault";
		public readonly string	cm_strStandDefault			= "StandDefault";
		public readonly string	cm_strWorkDefault			= "WorkDefault";
		public readonly string	cm_strHelpServCfg			= "HelpServCfg";
		public readonly string	cm_strHelpStandCfg			= "HelpStandCfg";
        public readonly string cm_strHelpWorkCfg			= "HelpWorkCfg";
		public readonly string	cm_strNoArgs				= "NoArgs";
		public readonly string	cm_strHelpFlag				= "HelpFlag";
		public readonly string	cm_strDefaultFlag			= "DefaultFlag";
		public readonly string	cm_strSilentFlag			= "SilentFlag";
		/// <summary>
		/// Usage lines printed in the help text, one for each option.
		/// </summary>
		public readonly string	cm_strUsageServPath			= "UsageServPath";
		public readonly string	cm_strUsagePrevServPath		= "UsagePrevServPath";
		public readonly string	cm_strUsageSiteName			= "UsageSiteName";
		public readonly string	cm_strUsageSiteID			= "UsageSiteID";
		public readonly string	cm_strUsageStationID		= "UsageStationID";
        public readonly string cm_strUsageBatchNotificationServerName="UsageBatchNotificationServerName";
		/// <summary>
		/// Formatted with the old server path and written to the error stream when no installer
		/// entry matched it.
		/// </summary>
		public readonly string	cm_strPrevServPathNotFound	= "PrevServPathNotFound";
		public readonly string	cm_strDefaultValues			= "DefaultValues";
		/// <summary>
		/// Default-value lines printed under the DefaultValues heading in the help text.
		/// </summary>
		public readonly string	cm_strDefaultServPath1		= "DefaultServPath1";
		public readonly string	cm_strDefaultServPath2		= "DefaultServPath2";
		public readonly string	cm_strDefaultSiteName		= "DefaultSiteName";
		public readonly string	cm_strDefaultSiteID			= "DefaultSiteID";
		public readonly string	cm_strDefaultStationID		= "DefaultStationID";
        public readonly string cm_strDefaultBatchNotificationServerName="DefaultBatchNotificationServerName";
	}
}
