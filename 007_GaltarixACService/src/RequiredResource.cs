using System;

namespace Galtarix.ACService
{
	/// <summary>
	/// Class that holds information about a Resource that a particular IService requires.
	/// </summary>
	public class RequiredResource
	{
		//Internal Variables
		private AccessTypeEnum m_eRequiredAccess;
		private String m_strResourceName = "";

		/// <summary>
		/// Constructor for initial values.
		/// </summary>
		/// <param name="strResourceName">The Name of the Resource in the ResourceTable.</param>
		/// <param name="eRequiredAccess">The Required AccessType for the Resource.</param>
		public RequiredResource(String strResourceName, AccessTypeEnum eRequiredAccess)
		{
			// The name is stored as given, with no check, so a null passed here replaces the empty
			// default and ResourceName returns null.
			m_strResourceName = strResourceName;
			m_eRequiredAccess = eRequiredAccess;
		}

		/// <summary>
		/// Returns the Name of the Resource in the ResourceTable
		/// </summary>
		public String ResourceName
		{
			get { return m_strResourceName; }
		}

		/// <summary>
		/// Returns the Required AccessType of the Resource
		/// </summary>
		public AccessTypeEnum RequiredAccess
		{
			// ReadWrite (3) contains the WriteOnly bit (1), so (access & WriteOnly) is set for
			// both writing kinds; ReadOnly is 0 and cannot be tested that way.
			get { return m_eRequiredAccess; }
		}
	}
}
