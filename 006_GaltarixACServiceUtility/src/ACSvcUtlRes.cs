/*
 * Holds the resource manager for the utility's localized text, plus the keys used to look strings
 * up in it. Callers create an instance and pass one of these constants to GetString, as the
 * enable-service form does for its title, prompts and dialog headings. Some callers pass literal
 * keys that have no constant here.
 */
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACService.Utility
{
	public class ACSvcUtlRes : RENLETEC.Error.DorvolinResourceManager
	{
		/// <summary>
		/// The string given to the base constructor identifies the resource set that the base class
		/// reads these keys from.
		/// </summary>
		public ACSvcUtlRes() : base("Galtarix.ACService.Utility.ACSvcUtlRes")
		{
		}

		/// <summary>
		/// The constant's value, not its name, is the resource key, so cm_strServiceDisplayName
		/// looks up "KCServiceDisplayName". Because these are const, their values are compiled into
		/// calling assemblies, and changing one means rebuilding those callers.
		/// </summary>
		public const string cm_strCannotFindClass				= "CannotFindClass";
		public const string cm_strInterfaceNotImplemented		= "InterfaceNotImplemented";
		public const string cm_strError							= "Error";
		public const string cm_strResourceValidationErrorPrefix	= "ResourceValidationErrorPrefix";
	    public const string cm_strResourceValidationWarningPrefix	= "ResourceValidationWarningPrefix";
	    public const string cm_strErrorLoadingServiceComponent = "ErrorLoadingServiceComponent";
		public const string cm_strServices						= "Services";
		public const string cm_strSCMIsRunning					= "SCMIsRunning";
		public const string cm_strServiceDisplayName			= "KCServiceDisplayName";
        public const string cm_strUserNameEmpty                 = "UserNameEmpty";
        public const string cm_strEnterValidPassword            = "EnterValidPassword";
        public const string cm_strResourceErrorHeading	        = "ResourceErrorHeading";
        public const string cm_strResourceWarningHeading	    = "ResourceWarningHeading";
        public const string cm_strServiceComponentStartFailure = "ServiceComponentStartFailure";
        public const string cm_strServiceComponentStartSuccess = "ServiceComponentStartSuccess";
        public const string cm_strInvalidServicekey            = "InvalidServicekey"; 
        public const string cm_strEnable                       = "Enable";
        /// <summary>
        /// The form passes this text to string.Format with the service display name as {0}, and
        /// treats cm_strServiceComponentStartSuccess the same way, so both resource texts should
        /// contain that placeholder.
        /// </summary>
        public const string cm_strEnableServicePrompt          = "EnableServicePrompt";
        public const string cm_strDependentResourcePrompt      = "DependentResourcePrompt";
        
        public const string cm_strRead                         = "Read";
        public const string cm_strWrite                        = "Write";
        public const string cm_strReadWrite                    = "ReadWrite";

        public const string cm_strInvalidSwitchK               = "InvalidSwitchK";
        public const string cm_strInvalidSwitchA               = "InvalidSwitchA";
        public const string cm_strInvalidSwitchAFormat         = "InvalidSwitchAFormat";
        public const string cm_strInvalidSwitchP               = "InvalidSwitchP";
        public const string cm_strInvalidSwitchI               = "InvalidSwitchI";

        public const string cm_strHelpPrompt                   = "HelpPrompt";
        public const string cm_strDisableMessage               = "DisableMessage";
        public const string cm_strMessageCaption               = "MessageCaption";
	}
}
