using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 8 messages.
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV8 {
        /// <summary>
        /// Returns true/false for remote batch def having at least one listening tracking rule.
        /// </summary>
        /// <param name="strBatchDefGUID">GUID of batch def to look up.</param>
        /// <returns>True if batch def has one or more tracking listeners.</returns>
        bool HasPublishedBatchDef(string strBatchDefGUID);

        /// <summary>
        /// Returns a set of files named as a batch class uses them for one scan source folder.
        /// </summary>
        /// <param name="strScanSourceFolderName">The scan source folder name, without any goop.</param>
        /// <returns>An ACIProperties collection containing the values for file name and unc path</returns>
		IACIProperties GetScanProfileFiles(string strScanSourceFolderName);
    }
}
