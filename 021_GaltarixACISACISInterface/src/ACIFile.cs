using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// This class is the serializable container for file results from an ACIS Client.
	/// It holds the contents of a remote AC file and its time modified UTC time.
	/// </summary>
	[Guid("3390384B-90D4-3A07-B092-4AEA76F70894")]
	[Serializable]
	public class ACIFile : IACIFile
	// PUBLIC: version
	{
		private byte[] m_byContentsArray;
		private DateTime m_dtmModified;
		

		/// <summary>
		/// ACIFile Constructor
		/// </summary>
		/// <param name="byContentsArray">The file contents.</param>
		/// <param name="dtmModified">The file modification date.</param>
		public ACIFile (byte[] byContentsArray, DateTime dtmModified)
		{
			m_byContentsArray = byContentsArray;
			// The time is tagged Local when stored and retagged Utc when read, and the ticks are
			// never converted. A time passed in as UTC therefore comes back unchanged, labelled as
			// UTC.
			m_dtmModified = DateTime.SpecifyKind(dtmModified, DateTimeKind.Local);
		}


        /// <summary>
        /// The contents of the file
        /// </summary>
		public byte[] Contents 
		{ get { return m_byContentsArray; } }


        /// <summary>
        /// The file modification date
        /// </summary>
		public DateTime Modified 
		{ get { return DateTime.SpecifyKind(m_dtmModified, DateTimeKind.Utc); } }
	}
}
