using System;

namespace Galtarix.ACService
{
	/// <summary>
	/// Represents all information about a single Active Capture Service Provider.
	/// </summary>
	public interface IServiceInfo
	{
		/// <summary>
		/// The Unique Identifier that represents this service.
		/// </summary>
		String Key {get;}
		
		/// <summary>
		/// The Display Name appearing in the Multi-Server Administrator.
		/// </summary>
		String DisplayName {get;}
		
		/// <summary>
		/// The Protocol Type that the Invoker should access the server through.
		/// </summary>
		String Protocol {get;}

		/// <summary>
		/// Represents the Dependencies of the other registered services.
		/// </summary>
		String[] Dependencies {get;}

		/// <summary>
		/// Boolean to specify if the Service needs to be logged on as active capture.
		/// </summary>
		bool RequiredLogonUser {get;}

		/// <summary>
		/// Help ID related to the Service.
		/// </summary>
		long HelpID {get;}

		/// <summary>
		/// Represents the Required Resources for the class.
		/// </summary>
		RequiredResource[] RequiredResources {get;}

		/// <summary>
		/// Method for the array of error message Objects for validation of the Service.
		/// </summary>
		/// <returns>String array containing the error messages for object validity.</returns>
		String[] ValidateErrorResources();
		
		/// <summary>
		/// Method for the array of warning message Objects for validation of the Service.
		/// </summary>
		/// <returns>String array containing the warning messages for object validity.</returns>
		String[] ValidateWarningResources();
	}
}
