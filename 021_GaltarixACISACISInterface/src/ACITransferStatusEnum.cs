using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Enumeration for status of a client request on the remote site.
	/// </summary>
	[Guid("E7643EFB-A5B7-3B57-B6FA-829FB8150506")]
	public enum ACITransferStatusEnum : int
	// PUBLIC: version
	{
		/// <summary>
		/// TID is unknown and status not available
		/// </summary>
		Unknown				= 0,
		/// <summary>
		/// An action was requested, but not started on remote site.
		/// </summary>
		NotStarted			= 1,
		/// <summary>
		/// An action was requested and it has started on the remote site.
		/// </summary>
		ServerProcessing	= 2,
		/// <summary>
		/// An action was complete.
		/// </summary>
		Complete			= 3,
		/// <summary>
		/// An action was requested, but it did not complete successfully.
		/// </summary>
		Error				= 4,
		/// <summary>
		/// An action was requested, but the task ended abnormally or the client abnormally reported cancellation.
		/// </summary>
		NeedsCleanup		= 5,
		/// <summary>
		/// An action was requested, but not started on remote site - in the waiting queue.
		/// </summary>
		ServerQueued		= 6,
		/// <summary>
		/// A batch was downloaded, but its downloaded images need to be replicated to the database.
		/// </summary>
		RemoteDownloaded	= 7,
		/// <summary>
		/// ACIS server replicating the batch from the database to the file system cache area.
		/// </summary>
		Replicating		    = 8,
		/// <summary>
		/// Results of the ACIS remote client (Galtarix.ACIS.Remote): the files were written, the server
		/// sent no file data, the server does not know the TID (its error 8005).
		/// </summary>
		Success = 9,
		ErrorNoFileData = 10,
		TIDDOESNOTEXIST = 11
	}
}
