/*
 * Defines the utility's exception types. Two derive from ArgumentException, for a bad service key
 * or service component. Two derive from ApplicationException and are caught by type in the
 * enable-service form: one for a failure to open the services snap-in, and one carrying validation
 * errors and warnings.
 */
using System;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// Exception for invalid Service Key.
	/// </summary>
	public class InvalidServiceKeyException : System.ArgumentException
	{
        public InvalidServiceKeyException(string message) : base(message) { }
        public InvalidServiceKeyException(string message,
            System.Exception innerException) : base(message, innerException) { }
    }

	/// <summary>
	/// Exception for invalid Service Component.
	/// </summary>
	public class InvalidServiceComponentException : System.ArgumentException
	{
        public InvalidServiceComponentException(string message) : base(message) { }
        public InvalidServiceComponentException(string message,
            System.Exception innerException) : base(message, innerException) { }
	}

	/// <summary>
	/// Exception for failure to open Computer Management snap-in.
	/// </summary>
	public class ServicesMMCOpenException : System.ApplicationException
	{
        public ServicesMMCOpenException(string message) : base(message) { }
        public ServicesMMCOpenException(string message,
            System.Exception innerException) : base(message, innerException) { }
    }

	/// <summary>
	/// Exception for failure to start a Service Component.
	/// </summary>
	public class EnableServiceException : System.ApplicationException
	{
		/// <summary>
		/// Set only by the two-array constructor; the message constructors leave both arrays null.
		/// </summary>
		private string[] errors;
		private string[] warnings;

        public EnableServiceException(string message) : base(message) { }
        public EnableServiceException(string message,
            System.Exception innerException) : base(message, innerException) { }

		public EnableServiceException(string[] errors, string[] warnings)
		{
			this.errors = errors;
			this.warnings = warnings;
		}

		/// <summary>
		/// True when at least one error string was supplied. The form uses it to choose the error
		/// heading over the warning heading.
		/// </summary>
		public bool HasErrors()
		{
			return (0 < errors.Length);
		}

		public string ValidationMessage
		{
			get
			{
				// Errors are concatenated with no separator, then each warning follows on its own
				// line. For example, errors {"E1","E2"} and warnings {"W1"} give "E1E2", a CRLF,
				// then "W1". With no warnings, only the joined errors are returned.
				string strMessage = string.Join("", errors);

				if (0 < warnings.Length)
					strMessage += "\r\n" + string.Join("\r\n", warnings);

				return strMessage;
			}
		}
	}
}
