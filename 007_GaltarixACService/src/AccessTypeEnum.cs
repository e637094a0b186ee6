namespace Galtarix.ACService
{
	/// <summary>
	/// The Enumeration that defines the AccessTypes that an instance of IService
	/// may request for a particular Resource.
	/// </summary>
	public enum AccessTypeEnum
	{
		/// <summary>
		/// The IServices should only read the information contained in the ITable.
		/// </summary>
		ReadOnly		= 0,
		
		/// <summary>
		/// The IServices will write the information contained in the ITable.
		/// </summary>
		WriteOnly		= 1,
		
		/// <summary>
		/// The Services will read and write the information contained in the ITable.
		/// </summary>
		ReadWrite		= 3,

		// The names that 054 uses for the same access types.
		atRead			= ReadOnly,
		atWrite			= WriteOnly,
		atReadWrite		= ReadWrite,
	}
}
