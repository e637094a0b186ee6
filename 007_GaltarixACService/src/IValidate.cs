using System;
namespace Galtarix.ACService
{
	/// <summary>
	/// IValidate Interface represents the methods for validation of all Active Capture Service Objects.
	/// </summary>
	public interface IValidate
	{
		/// <summary>
		/// Method for the array of error message Objects for validation.
		/// </summary>
		/// <returns>String array containing the error messages for object validity.</returns>
		String[] ValidateErrors();
		
		/// <summary>
		/// Method for the array of warning message Objects for validation.
		/// </summary>
		/// <returns>String array containing the warning messages for object validity.</returns>
		String[] ValidateWarnings();
	}
}
