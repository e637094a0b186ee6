using System;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// This class is the serializable container for file part results from an ACIS Client.
	/// It holds part of the contents of a remote AC file, its time modified UTC time and the total file size.
	/// </summary>
	[Serializable]
	public class ACIFilePart : ACIFile, IACIFilePart
	// PUBLIC: version
	{
		private long m_lSize;
		

		/// <summary>
		/// ACIFilePart Constructor
		/// </summary>
		/// <param name="byContentsArray">The file contents.</param>
		/// <param name="dtmModified">The file modification date.</param>
		/// <param name="lTotalSize">The file total size.</param>
		public ACIFilePart (byte[] byContentsArray, DateTime dtmModified, long lTotalSize) :
            base(byContentsArray, dtmModified)
		{
			// The total file size is kept apart from the length of Contents, so a caller can tell
			// that this part is incomplete, for example 65536 bytes of a 200000-byte file.
			m_lSize = lTotalSize;
		}


        /// <summary>
        /// The file size
        /// </summary>
		public long Size 
		{ get { return m_lSize; } }
	}
}
