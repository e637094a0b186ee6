using System;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACDeployUtil
{
  /// <summary>
  /// DorvolinACDeployUtilException defines the custom application exception errors.
  /// </summary>
  public class DorvolinACDeployUtilException : DorvolinException
  {
    /// <summary>
    /// Enumerates the specific exceptions contained in this DLL.
    /// </summary>
    public enum ExceptionsEnum
    {
      /// <summary>
      /// Values start at 1001 and increase by one. Each value is used both as the resource id for
      /// its message and, through Main, as the process exit code. Reordering or inserting entries
      /// changes both.
      /// </summary>
      ACNotFound = 1001,
      UnknownParameter,
      InvalidValue,
      UnexpectedError,
      ExistingStationID,
      InvalidParameterForConfiguration,
      ServerPathNotAccessible
    }
    ;

    public DorvolinACDeployUtilException(string strModuleID, object source, ExceptionsEnum eError, string message)
      : base(cm_strModuleID, source, (int)eError, message)
    {
    }

    /// <summary>
    /// Constructor for the DorvolinACDeployUtilException class.  This method looks up the base
    /// exception string, combines it with the passed in string and creates a new message.
    /// </summary>
    /// <param name="oSource">The object calling the exception.</param>
    /// <param name="eType">The custom exception code that is being called.</param>
    /// <param name="strExceptionMessage">The custom information for this exception.</param>
    /// <param name="strParameter">The parameter to be replaced in the exception string.</param>
    public DorvolinACDeployUtilException(object oSource, ExceptionsEnum eType, String strExceptionMessage, String strParameter)
      : this(cm_strModuleID, oSource, eType, GetExceptionString(eType, strExceptionMessage, strParameter))
    {
    }

    /// <summary>
    /// Constructor for the DorvolinACDeployUtilException class.  This method looks up the base
    /// exception string, combines it with the passed in string and creates a new message.
    /// </summary>
    /// <param name="oSource">The object calling the exception.</param>
    /// <param name="eType">The custom exception code that is being called.</param>
    /// <param name="strExceptionMessage">The custom information for this exception.</param>
    public DorvolinACDeployUtilException(object oSource, ExceptionsEnum eType, String strExceptionMessage)
      : this(oSource, eType, strExceptionMessage, "")
    {
    }

    /// <summary>
    /// Constructs a string combining the proper exception text for the passed in
    /// error code, the passed in exception message and the passed in parameter.
    /// </summary>
    /// <param name="eType">The exception error code indicating the exception text to use.</param>
    /// <param name="strExceptionMessage">The detailed message returned by the exception that occurred.</param>
    /// <param name="strParameter">The parameter to use in formatting the string of text</param>
    /// <returns>A String with the desired results.</returns>
    private static String GetExceptionString(ExceptionsEnum eType, String strExceptionMessage, String strParameter)
    {
      // With no parameter, the resource text is followed by strExceptionMessage. With a parameter,
      // the resource text is formatted with it and strExceptionMessage does not appear.
      if (strParameter.Length == 0)
      {
        return new DorvolinACDeployUtilRes().GetString((int)eType) + strExceptionMessage;
      }
      else
      {
        string[] args = { strParameter };
        return new DorvolinACDeployUtilRes().GetFormattedString((int)eType, args);
      }
    }

    #region Member Variables...

    private static readonly string cm_strModuleID = "";

    #endregion
  }
}
