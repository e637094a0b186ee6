/*
 * Contract for a single ID pair: GUID, table, column, original ID and new ID, each readable and
 * writable, used by both collection and database code.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for IAcisIdMapInfo.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("E1AC8941-F15A-47cf-A134-2D1CECDC64E3") ]
	public interface IAcisIdMapInfo
	{
		string BatchDefGUID
		{
			get; set;
		}

		string TableName
		{
			get; set;
		}

		string ColumnName
		{
			get; set;
		}

		int OriginalID
		{
			get; set;
		}

		int NewID 
		{ 
			get; set;
		}
	}
}
