using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Download InProgress states
	/// </summary>
	[Guid("482CA471-ADE5-4943-BFF6-AAC7D722AA03")]
	public enum InProgressStateEnum :int
	{
		/// <summary>
		/// The batch is ready for download; used when displaying status in the download manager.
		/// </summary>
		ReadyForDownload = 1,
		/// <summary>
		/// Status telling the satelliste that the batch download needs to wait a little while.
		/// </summary>
		Downloading = 2,
		/// <summary>
		/// Status telling the central site that ACIS completed downloading the batch. Replication is then responsible for figuring out what needs
		/// to be replicated and telling ACIS. When ACIS gets the call it deletes the table entry for this batch download on the central site.
		/// </summary>
		DownloadCompleted = 3,
		/// <summary>
		/// Negative states mean something went wrong. This is the catch all is "there was an error" unspecified state.
		/// </summary>
		DownloadedError = -1,
		/// <summary>
		/// Indicates that this Batch is Pinned : the download manager should be stopping work on
		/// downloading this batch.
		/// </summary>
		PinnedBatch = 4,
        /// <summary>
        /// Indicates that this Batch has been successfully downloaded but is now being replicated to backings.
        /// </summary>
        Replicating = 5
    }
}
