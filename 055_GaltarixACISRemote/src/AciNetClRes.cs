/*
 * Declares the keys for the remote client's message strings, such as connection failure, file
 * transfer status, credential dialog text and an HTTP 405 error, and binds them to a named
 * resource set through the base class.
 */
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACIS.Remote
{
	/// <summary>
	/// Contains resources used in AciNetCl assembly
	/// </summary>
	internal class AciNetClRes : DorvolinResourceManager
	{
		public const string cm_strConnectionFailed						= "IDS_1000";
		public const string cm_strFileTransferStatusMessage				= "IDS_1001";
		public const string cm_strCurrentFileTransferMessage			= "IDS_1002";
		public const string cm_strFileTransferCancelledMessage			= "IDS_1003";
		/// <summary>
		/// Used as a format string by the credential dialogs, with its placeholder filled by the
		/// central site host name.
		/// </summary>
		public const string cm_strCredentialDialogPrompt				= "IDS_1004";
		public const string cm_strCredentialDialogCaption				= "IDS_1005";
		public const string cm_strErrorMessageHTTP405					= "IDS_1006";
		/// <summary>
		/// Unlike the keys above, this one is a plain integer rather than an "IDS_" string key.
		/// </summary>
		public const int cm_nErrorMessageDownloadFileChanged			= 1007;

		public AciNetClRes():base("Galtarix.ACIS.Remote.AciNetClRes")
		{
		}
	}
}
