namespace Galtarix.ACService
{
	/// <summary>
	/// Interface that represetns an Active Capture Service.  This is the
	/// main service interface.
	/// </summary>
	public interface IService
	{
		/// <summary>
		/// Performs all initialization of the IService object.
		/// </summary>
		void Start();

		/// <summary>
		/// Shut down and Clean up operations.
		/// </summary>
		void Stop();

		/// <summary>
		/// Initial setup of IService object.
		/// </summary>
		/// <param name="oServiceUtil">The Utility for Logging and initial setup.</param>
		void Init(IServiceUtil oServiceUtil);
}
}
