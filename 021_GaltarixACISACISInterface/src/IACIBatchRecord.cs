using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Interface Definition for inserting and exporting batches from remote sites to the central site.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsDual),Guid("A74E9C8C-331E-4eca-B7F8-DCD1E0E1370A")]
	public interface IACIBatchRecord
	// PUBLIC: version
	{
		/// <summary>
		/// The name of the batch this batch record is describing.
		/// </summary>
		string BatchName {get; set;}

		/// <summary>
		/// The name of the batch class for this batch record.
		/// </summary>
		string ClassName {get; set;}

		/// <summary>
		/// The batch creation date, in UTC time
		/// </summary>
		DateTime CreationDate {get; set;}

		/// <summary>
		/// Checks the batch for errors - indexed and accept fails, missing documents or document sets, or 0 sized files in the batch.
		/// </summary>
		bool ContainsErrors {get; set;}

		/// <summary>
		/// The source batch class's ID
		/// </summary>
		Int32 BatchClassID {get; set;}

		/// <summary>
		/// The time zone offset from greenwich mean time, of the source site.
		/// </summary>
		Int32 CreationTimeZone {get; set;}

		/// <summary>
		/// The name of the time zone where the source site was created
		/// </summary>
		string CreationSiteTZName {get; set;}

		/// <summary>
		/// The associated validation profile for the source batch
		/// </summary>
		Int32 ValProfileKey {get; set;}

		/// <summary>
		/// The guid of the site where the batch class was created.
		/// </summary>
		string BatchClassCreationSiteGUID {get; set;}
	}
}
